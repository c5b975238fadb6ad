namespace GarbeNix.TaskFactory.FileGateway
{
    /// <summary>
    /// Base of the validators that check an item against a composite filter saved as XML.
    /// </summary>
    public abstract class CompositeFilterValidator
    {
    }
}
