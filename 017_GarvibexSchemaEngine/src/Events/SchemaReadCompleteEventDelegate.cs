namespace Garvibex.SchemaEngine.Events
{
    /// <summary>
    /// Represents a method that will handle the <see cref="SchemaReadCompleteEvent"/> from the target.
    /// </summary>
    /// <param name="sender">The object that raised the event.</param>
    /// <param name="e">The event arguments.</param>
    public delegate void SchemaReadCompleteEventDelegate(object sender, SchemaReadCompleteEvent e);
}
