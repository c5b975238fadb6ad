/*
 * An empty message type that carries no data; its type alone is its meaning.
 */
namespace GarbeNix.UI.Events.Global
{
    public class HideActivityMonitor
    {
        #region CONSTRUCTORS

        public HideActivityMonitor() { }

        #endregion
    }
}
