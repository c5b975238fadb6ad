namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Put in the Tag of a form or user control to mark its controls as already scaled, so that
    /// <see cref="ControlHelper"/> does not scale them again.
    /// </summary>
    public sealed class AutoScaleInhibitTag
    {
    }
}
