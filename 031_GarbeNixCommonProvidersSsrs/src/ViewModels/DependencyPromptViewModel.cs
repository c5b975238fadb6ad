using System;
using System.Collections.Generic;
using System.Windows.Input;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;

using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// View model for dependency prompt.
    /// </summary>
    public class DependencyPromptViewModel : ViewModelBase
    {
        /// <summary>
        /// The dependency lookup is run asynchronously through this delegate's BeginInvoke whenever
        /// DependencyMessage changes.
        /// </summary>
        private delegate void GetDependenciesDelegate(DependencyMessage dependencyMessage);

        private readonly GetDependenciesDelegate _dependeciesDelegate;

        private DependencyMessage _dependencyMessage;

        /// <summary>
        /// Starts busy, since dependencies are expected to load as soon as a message is assigned.
        /// </summary>
        private Boolean _isBusy = true;

        private IEnumerable<ReportMetadata> _reports;

        /// <summary>
        /// Initializes a new instance of the <see cref="DependencyPromptViewModel"/> class.
        /// </summary>
        public DependencyPromptViewModel()
        {
            MoveDependencyCommand = new RelayCommand<CopyItemMessage>(MoveDependency);
            DoNotMoveDependencyCommand = new RelayCommand<CopyItemMessage>(DoNotMoveDependencies);

            // The lookup body is empty, so Reports stays unset and IsBusy stays true unless they
            // are set from outside this view model.
            _dependeciesDelegate = dependencyMessage => 
                                       {
                                       };
        }

        /// <summary>
        /// Gets the move dependency command.
        /// </summary>
        /// <value>
        /// The move dependency command.
        /// </value>
        public ICommand MoveDependencyCommand { get; private set; }

        /// <summary>
        /// Gets the do not move dependency command.
        /// </summary>
        /// <value>
        /// The do not move dependency command.
        /// </value>
        public ICommand DoNotMoveDependencyCommand { get; private set; }

        /// <summary>
        /// Gets or sets the dependency message.
        /// </summary>
        /// <value>
        /// The dependency message.
        /// </value>
        public DependencyMessage DependencyMessage
        {
            get
            {
                return _dependencyMessage;
            }
            set
            {
                if (_dependencyMessage == value)
                {
                    return;
                }

                _dependencyMessage = value;

                // BeginInvoke runs on a thread-pool thread and the setter returns right away. The
                // result is never collected with EndInvoke.
                _dependeciesDelegate.BeginInvoke(value, null, null);

                RaisePropertyChanged("DependencyMessage");
            }
        }

        /// <summary>
        /// Gets or sets the reports.
        /// </summary>
        /// <value>
        /// The reports.
        /// </value>
        public IEnumerable<ReportMetadata> Reports
        {
            get
            {
                return _reports;
            }
            set
            {
                if (_reports == value)
                {
                    return;
                }

                _reports = value;

                RaisePropertyChanged("Reports");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is busy.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is busy; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;

                RaisePropertyChanged("IsBusy");
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is overwrite.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is overwrite; otherwise, <c>false</c>.
        /// </value>
        public Boolean Overwrite { get; set; }

        /// <summary>
        /// The user chose to copy dependencies as well. Both prompt flags are cleared so the resent
        /// message does not ask again, and the overwrite choice is taken from Overwrite.
        /// </summary>
        private void MoveDependency(CopyItemMessage message)
        {
            if (message != null)
            {
                message.MoveDependencies = true;
                message.PromptIfDependencies = false;
                message.IsOverwrite = Overwrite;
                message.PromptOverwrite = false;
            }

            // Sent even when the message is null, so receivers of CopyItemMessage can get a null.
            Messenger.Default.Send(message);
        }

        /// <summary>
        /// Same as MoveDependency, except that the item is copied without its dependencies.
        /// </summary>
        private void DoNotMoveDependencies(CopyItemMessage message)
        {
            if (message != null)
            {
                message.MoveDependencies = false;
                message.PromptIfDependencies = false;
                message.IsOverwrite = Overwrite;
                message.PromptOverwrite = false;
            }

            Messenger.Default.Send(message);
        }
    }
}
