/*
 * View model contract for a long-running process, exposing status, progress text, title and cancel
 * support as bindable properties, with Start to begin the process.
 */
namespace GarbeNix.SqlEditor.Helper
{
    using System.ComponentModel;
    using GalaSoft.MvvmLight.Command;

    public interface IProcessHandlerViewModel : INotifyPropertyChanged
    {
        string Status { get; }
        string Progress { get; set; }
        bool CanCancel { get; }
        bool ShowsProgress { get; }
        string Title { get; }
        RelayCommand CancelCommand { get; }
        void Start();
    }
}
