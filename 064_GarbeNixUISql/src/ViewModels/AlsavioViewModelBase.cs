/*
 * Base view model that gives each instance a fresh Guid for tagging messages and picks a task
 * scheduler for the current thread.
 */
namespace GarbeNix.UI.Sql.ViewModels
{
    using GalaSoft.MvvmLight;
    using GarbeNix.UI.Sql.Interfaces;
    using System;
    using System.Threading;
    using System.Threading.Tasks;

    public class AlsavioViewModelBase : ViewModelBase, IContextService
    {
        public const string InstanceIdPropertyName = "InstanceId";
        
        public AlsavioViewModelBase()
        {
            InstanceId = Guid.NewGuid();
        }

        public Guid InstanceId { get; private set; }

        public bool IsCleared { get; set; }

        public TaskScheduler GetCurrentContext()
        {
            // Falls back to TaskScheduler.Current when the thread has no synchronization context,
            // because FromCurrentSynchronizationContext throws in that case.
            return SynchronizationContext.Current == null 
                ? TaskScheduler.Current 
                : TaskScheduler.FromCurrentSynchronizationContext();
        }
    }
}
