using System;
using System.Windows.Input;

using GalaSoft.MvvmLight.Command;

using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// View model for managing application settings.
    /// </summary>
    public class ApplicationSettingsViewModel : AlsavioViewModelBase
    {
        private long _reportDataThreshold;

        private double _reportRedPercentThreshold;

        private long _reportRowsThreshold;

        private double _reportTimeThreshold;

        private double _reportYellowPercentThreshold;

        /// <summary>
        /// Initializes a new instance of the <see cref="ApplicationSettingsViewModel" /> class.
        /// </summary>
        public ApplicationSettingsViewModel()
        {
            ResetSettingsCommand = new RelayCommand(ResetSettings);
            SaveSettingsCommand = new RelayCommand(SaveSettings);

            // With no profile loaded, every threshold keeps its default of zero and the commands
            // still exist, so the view can bind before any profile is loaded.
            if (SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile == null) return;

            _reportTimeThreshold = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.AverageTimeCutoff;
            // The profile stores the yellow and red thresholds as fractions, while the view shows
            // percentages, so 0.8 becomes 80 here and SaveSettings divides by 100 to store it
            // again.
            _reportYellowPercentThreshold = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowTimePercentageThreshold * 100;
            _reportRedPercentThreshold = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.RedTimePercentageThreshold * 100;
            _reportRowsThreshold = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageRowsThreshold;
            _reportDataThreshold = SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageDataSizeThreshold;
        }

        /// <summary>
        /// Gets or sets the report average data threshold.
        /// </summary>
        /// <value>
        /// The report average data threshold.
        /// </value>
        public long ReportDataThreshold
        {
            get
            {
                return _reportDataThreshold;
            }

            set
            {
                if (_reportDataThreshold == value)
                {
                    return;
                }

                _reportDataThreshold = value;
                RaisePropertyChanged("ReportDataThreshold");
            }
        }

        /// <summary>
        /// Gets or sets the report red percent threshold.
        /// </summary>
        /// <value>
        /// The report red percent threshold.
        /// </value>
        public double ReportRedPercentThreshold
        {
            get
            {
                return _reportRedPercentThreshold;
            }

            set
            {
                // Doubles are compared within double.Epsilon rather than with ==, so a set that
                // changes nothing raises no change notification.
                if (Math.Abs(_reportRedPercentThreshold - value) < double.Epsilon)
                {
                    return;
                }

                _reportRedPercentThreshold = value;
                RaisePropertyChanged("ReportRedPercentThreshold");
            }
        }

        /// <summary>
        /// Gets or sets the report rows threshold.
        /// </summary>
        /// <value>
        /// The report rows threshold.
        /// </value>
        public long ReportRowsThreshold
        {
            get
            {
                return _reportRowsThreshold;
            }

            set
            {
                if (_reportRowsThreshold == value)
                {
                    return;
                }

                _reportRowsThreshold = value;
                RaisePropertyChanged("ReportRowsThreshold");
            }
        }

        /// <summary>
        /// Gets or sets the report time threshold.
        /// </summary>
        /// <value>
        /// The report time threshold.
        /// </value>
        public double ReportTimeThreshold
        {
            get
            {
                return _reportTimeThreshold;
            }

            set
            {
                if (Math.Abs(_reportTimeThreshold - value) < double.Epsilon)
                {
                    return;
                }

                _reportTimeThreshold = value;
                RaisePropertyChanged("ReportTimeThreshold");
            }
        }

        /// <summary>
        /// Gets or sets the report yellow percent threshold.
        /// </summary>
        /// <value>
        /// The report yellow percent threshold.
        /// </value>
        public double ReportYellowPercentThreshold
        {
            get
            {
                return _reportYellowPercentThreshold;
            }

            set
            {
                if (Math.Abs(_reportYellowPercentThreshold - value) < double.Epsilon)
                {
                    return;
                }

                _reportYellowPercentThreshold = value;
                RaisePropertyChanged("ReportYellowPercentThreshold");
            }
        }

        /// <summary>
        /// Gets the reset settings command.
        /// </summary>
        /// <value>
        /// The reset settings command.
        /// </value>
        public ICommand ResetSettingsCommand { get; private set; }

        /// <summary>
        /// Gets the save settings command.
        /// </summary>
        /// <value>
        /// The save settings command.
        /// </value>
        public ICommand SaveSettingsCommand { get; private set; }

        /// <summary>
        /// Restores the built-in defaults and saves them at once, so a reset survives a restart
        /// without pressing Save.
        /// </summary>
        private void ResetSettings()
        {
            ReportTimeThreshold = 2;
            ReportYellowPercentThreshold = 80;
            ReportRedPercentThreshold = 95;
            ReportRowsThreshold = 1000;
            // 5242880 bytes is 5 * 1024 * 1024, that is, 5 MB of average data size.
            ReportDataThreshold = 5242880;

            SaveSettings();
        }

        /// <summary>
        /// Negative inputs are clamped to zero before they reach the profile; values above 100
        /// percent are passed on unchanged.
        /// </summary>
        private void SaveSettings()
        {
            if (SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile == null) return;

            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.AverageTimeCutoff = 
                ReportTimeThreshold < 0 ? 0 : ReportTimeThreshold;

            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowTimePercentageThreshold = 
                ReportYellowPercentThreshold < 0 ? 0 : ReportYellowPercentThreshold / 100;
            
            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.RedTimePercentageThreshold =
                ReportRedPercentThreshold < 0 ? 0 : ReportRedPercentThreshold / 100;

            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageRowsThreshold = 
                ReportRowsThreshold < 0 ? 0 : ReportRowsThreshold;

            SsrsMonitoringConsoleProfileManager.SsrsMonitoringConsoleProfile.YellowAverageDataSizeThreshold = 
                ReportDataThreshold < 0 ? 0 : ReportDataThreshold;

            // The profile is changed in place first and only then written out, so the fields must
            // be assigned before Save is called.
            SsrsMonitoringConsoleProfileManager.Save();
        }
    }
}
