/*
 * Carries an untyped context object handed to a feature's CreateControl.
 */
namespace GarbeNix.UI.Events.Global
{
    public interface IStartupContext
    {
        object Context { get; }
    }
}
