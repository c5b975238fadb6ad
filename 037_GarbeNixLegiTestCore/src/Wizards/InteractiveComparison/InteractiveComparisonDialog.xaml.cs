/*
 * Window that hosts the interactive comparison wizard control and closes with a dialog result. The
 * caller should read CreateDataComparisonInfo once the dialog returns true.
 */
using System.Windows;
using System.Windows.Controls;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    public partial class InteractiveComparisonDialog : Window
    {
        private readonly InteractiveComparisonWizardControl mInnerControl;

        public InteractiveComparisonDialog(ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest, DataComparisonInfo comparisonInfo)
        {
            InitializeComponent();

            ContentHost.Content = mInnerControl =
                new InteractiveComparisonWizardControl(targetSuite, targetGroup, targetTest, comparisonInfo);
        }

        public DataComparisonInfo CreateDataComparisonInfo()
        {
            return mInnerControl.CreateDataComparisonInfo();
        }

        private void OnCancelClicked(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }

        private void OnOkClicked(object sender, RoutedEventArgs e)
        {
            // If validation fails, DialogResult is left unset, so the window stays open for the
            // user to correct the input.
            if (mInnerControl.Validate())
                DialogResult = true;
        }
    }
}
