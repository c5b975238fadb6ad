using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows;

namespace GarbeNix.TaskFactory.Tasks.UI.TFClasses
{
    /// <summary>
    /// Base dialog for the task editors (WPF): supplies the edition, upgrade and help link texts that
    /// the footer shows, following the licence state.
    /// </summary>
    public class BaseWindow : Window
    {
        private const string BaseRedirectorUrlHelp =
            "http://www.help-redirect.example/pages/?src=taskfactory-help&id=";

        private const string BaseRedirectorUrlVideohelp =
            "http://www.help-redirect.example/pages/?src=taskfactory-videohelp&id=";

        public BaseWindow()
        {
            if (Telerik.Windows.Controls.StyleManager.ApplicationTheme == null)
            {
                Telerik.Windows.Controls.StyleManager.ApplicationTheme = new Telerik.Windows.Controls.Office_BlackTheme();
            }

            HelpId = string.Empty;
            ComponentLevel = ComponentLevelEnum.Standard;
            Title = this.Title + " - " + FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
        }

        protected string HelpId { get; set; }

        /// <summary>
        /// Is this a Standard or Professional level task
        /// </summary>
        public ComponentLevelEnum ComponentLevel { get; protected set; }

        public string LicenseEditionText
        {
            get
            {
                if (Licensing.IsTrialOrNotRegistered())
                {
                    if (ComponentLevel == ComponentLevelEnum.Free)
                        return "Community Edition Task";
                    if (ComponentLevel == ComponentLevelEnum.Professional)
                        return "Professional Edition Task (Developer Mode – BIDS Only)";
                    return "Standard Edition Task (Developer Mode – BIDS Only)";
                }

                if (ComponentLevel == ComponentLevelEnum.Professional)
                {
                    string edition = "Professional Edition Task";
                    if (Licensing.GetEditionName().Contains("Standard"))
                        edition += " (Developer Mode – BIDS Only)";
                    return edition;
                }

                return "Standard Edition Task";
            }
        }

        public bool ShouldShowExplainLink
        {
            get { return Licensing.IsTrialOrNotRegistered() && ComponentLevel != ComponentLevelEnum.Free; }
        }

        public bool ShouldShowUpgradeLink
        {
            get
            {
                if (Licensing.IsTrialOrNotRegistered())
                    return true;
                return ComponentLevel == ComponentLevelEnum.Professional && Licensing.GetEditionName().Contains("Standard");
            }
        }

        public string UpgradeLinkText
        {
            get
            {
                if (Licensing.IsTrialOrNotRegistered())
                    return "Upgrade To Standard Version";
                if (ComponentLevel == ComponentLevelEnum.Professional && Licensing.GetEditionName().Contains("Standard"))
                    return "Upgrade To Professional Edition";
                return string.Empty;
            }
        }

        public string VideoLinkUrl
        {
            get { return BaseRedirectorUrlVideohelp + HelpId; }
        }

        public string HelpLinkUrl
        {
            get { return BaseRedirectorUrlHelp + HelpId; }
        }

        /// <summary>
        /// Closes the dialog as accepted; the view models' RequestClose events are wired to it.
        /// </summary>
        protected void Close(object sender, EventArgs e)
        {
            DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Indicates what type of Task Factory task this is
        /// </summary>
        public enum ComponentLevelEnum
        {
            Standard = 0,
            Free = 1,
            Professional = 2
        }
    }
}
