/*
 * Supplies the footer's bindable commands and display values. The video and help URLs, license
 * edition text and link visibility flags come from the BaseWindow passed to the constructor. Each
 * command is created on first access and cached in its field, so the view always gets the same
 * instance. Link launches go through Process.Start, and any exception is swallowed so a failed
 * launch leaves the UI as it was. The can-execute checks and OpenHelpLink are virtual, so
 * subclasses can change enablement or help behavior; the base versions always allow execution.
 */
using System;
using System.Diagnostics;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.Components.UI.TFClasses;


namespace GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels
{
    public class FooterControlViewModel : ViewModelBase
    {
        #region Private Fields

        /// <summary>
        /// Stored as given by the constructor; every member that reads it needs it to be non-null.
        /// </summary>
        private readonly BaseWindow _window;
        private RelayCommand _launchProductVersionCommand;
        private RelayCommand _launchUpgradeCommand;
        private RelayCommand _launchExplainLinkCommand;

        private RelayCommand _openVideoLinkCommand;
        private RelayCommand _openHelpLinkCommand;

        #endregion Private Fields

        #region Commands

        public ICommand LaunchProductVersionCommand
        {
            get
            {
                // Created on the first read and reused afterwards; the other command properties
                // follow the same pattern.
                return _launchProductVersionCommand ??
                       (_launchProductVersionCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/pages/?id=taskfactory"), CanOpenLink));
            }
        }

        public ICommand LaunchUpgradeCommand
        {
            get
            {
                return _launchUpgradeCommand ??
                       (_launchUpgradeCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/pages/?id=taskfactory-buy"), CanOpenLink));
            }
        }

        public ICommand LaunchExplainCommand
        {
            get
            {
                return _launchExplainLinkCommand ??
                       (_launchExplainLinkCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/help/taskfactory/scr/communityedition_bids_only.htm"), CanOpenLink));
            }
        }

        public ICommand OpenVideoLinkCommand
        {
            get
            {
                return _openVideoLinkCommand ??
                       (_openVideoLinkCommand = new RelayCommand(() => OpenLink(_window.VideoLinkUrl), CanOpenLink));
            }
        }

        /// <summary>
        /// Shared by the fixed-address commands and the video command; a link that cannot be opened
        /// is simply ignored.
        /// </summary>
        private void OpenLink(string link)
        {
            try
            {
                Process.Start(link);
            }
            catch (Exception)
            {
                // Can't open link;
            }
        }

        /// <summary>
        /// Returning true keeps every link command enabled unless a subclass overrides this.
        /// </summary>
        public virtual bool CanOpenLink()
        {
            return true;
        }

        public ICommand OpenHelpLinkCommand
        {
            get
            {
                return _openHelpLinkCommand ??
                       (_openHelpLinkCommand = new RelayCommand(OpenHelpLink, CanOpenHelpLink));
            }
        }

        public virtual void OpenHelpLink()
        {
            try
            {
                // HelpLinkUrl is read each time the command runs, and any failure to start it is
                // ignored.
                Process.Start(_window.HelpLinkUrl);
            }
            catch (Exception)
            {
                //We don't have a default Help Link
            }
        }

        public virtual bool CanOpenHelpLink()
        {
            return true;
        }

        #endregion Commands

        #region Public Properties

        /// <summary>
        /// These pass-through properties raise no change notifications, so a binding sees the
        /// window's value from the time it read it.
        /// </summary>
        public bool ShowExplainLink
        {
            get { return _window.ShouldShowExplainLink; }
        }

        public string ComponentLevelString
        {
            get { return _window.LicenseEditionText; }
        }

        public bool ShowUpgradeLink
        {
            get { return _window.ShouldShowUpgradeLink; }
        }

        public string UpgradeLinkText
        {
            get { return _window.UpgradeLinkText; }
        }

        #endregion Public Properties

        #region Constructor

        public FooterControlViewModel(BaseWindow window)
        {
            _window = window;
        }

        #endregion Constructor
    }
}
