/*
 * Single-method contract for starting a run, as ConsoleActivityRunner does for one activity.
 */
namespace GarbeNix.UI.Activities
{
    public interface IActivityRunner
    {
        void Run();
    }
}
