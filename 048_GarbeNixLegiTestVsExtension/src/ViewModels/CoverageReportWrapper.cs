/*
 * Holds a coverage report's name and user along with a caller-supplied action, which it exposes
 * both as a property and as a bindable command.
 */
namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System;
    using GalaSoft.MvvmLight.Command;
    using HostIntegration.Models;

    /// <summary>
    /// Class that represents a wrapper around a Coverage Report.
    /// </summary>
    public class CoverageReportWrapper
    {
        public CoverageReportWrapper(CoverageReportModel report, Action view)
        {
            if (report == null)
            {
                throw new ArgumentNullException("report");
            }

            if (view == null)
            {
                throw new ArgumentNullException("view");
            }

            this.Name = report.Name;
            this.User = report.User;
            this.View = view;
            // The command wraps the same delegate as View and has no CanExecute predicate, so it
            // is always enabled.
            this.ViewCommand = new RelayCommand(view);
        }

        public string Name { get; private set; }

        public string User { get; private set; }

        public Action View { get; private set; }

        public RelayCommand ViewCommand { get; private set; }
    }
}
