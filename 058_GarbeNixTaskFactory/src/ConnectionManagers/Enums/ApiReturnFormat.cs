namespace GarbeNix.TaskFactory.ConnectionManagers.Enums
{
    /// <summary>
    /// The format an API answers in. The values match GarbeNix.Common.Rest.ApiReturnFormat; RegEx reads a plain
    /// text answer through a regular expression.
    /// </summary>
    public enum ApiReturnFormat
    {
        Json = 1,
        Xml = 2,
        String = 3,
        RegEx = 4
    }
}
