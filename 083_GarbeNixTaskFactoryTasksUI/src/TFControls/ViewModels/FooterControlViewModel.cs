using System;
using System.Diagnostics;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;

namespace GarbeNix.TaskFactory.Tasks.UI.TFControls.ViewModels
{
    /// <summary>
    /// The footer's links, read from the editor window it sits in.
    /// </summary>
    public class FooterControlViewModel : ViewModelBase
    {
        private readonly BaseWindow _window;
        private RelayCommand _launchProductVersionCommand;
        private RelayCommand _launchUpgradeCommand;
        private RelayCommand _launchExplainLinkCommand;
        private RelayCommand _openVideoLinkCommand;
        private RelayCommand _openHelpLinkCommand;

        public FooterControlViewModel(BaseWindow window)
        {
            _window = window;
        }

        public ICommand LaunchProductVersionCommand
        {
            get { return _launchProductVersionCommand ?? (_launchProductVersionCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/pages/?id=taskfactory"))); }
        }

        public ICommand LaunchUpgradeCommand
        {
            get { return _launchUpgradeCommand ?? (_launchUpgradeCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/pages/?id=taskfactory-buy"))); }
        }

        public ICommand LaunchExplainCommand
        {
            get { return _launchExplainLinkCommand ?? (_launchExplainLinkCommand = new RelayCommand(() => OpenLink("http://www.vendor.example/help/taskfactory/scr/communityedition_bids_only.htm"))); }
        }

        public ICommand OpenVideoLinkCommand
        {
            get { return _openVideoLinkCommand ?? (_openVideoLinkCommand = new RelayCommand(() => OpenLink(_window.VideoLinkUrl))); }
        }

        public ICommand OpenHelpLinkCommand
        {
            get { return _openHelpLinkCommand ?? (_openHelpLinkCommand = new RelayCommand(() => OpenLink(_window.HelpLinkUrl))); }
        }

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

        private static void OpenLink(string link)
        {
            try
            {
                Process.Start(link);
            }
            catch (Exception)
            {
                // The link can't be opened (no browser); nothing else to do.
            }
        }
    }
}
