namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    /// <summary>
    /// The kinds of report location that the location editor offers: one report file, a folder of report files,
    /// or a report server at its default web service path or at a path the user gives.
    /// </summary>
    public enum SsrsLocationType
    {
        File,
        Folder,
        WebServerDefaultPath,
        WebServerUserSpecifiedPath
    }
}
