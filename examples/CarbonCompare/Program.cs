using System;
using System.Windows.Forms;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Activities;

namespace CarbonCompare
{
    /// <summary>
    /// The comparison program. A results file given on the command line (one that "Save results…" wrote) opens as it
    /// was saved; otherwise the NewCompareScenario wizard asks for a new comparison. The wizard is WinForms and opens
    /// before any WPF type is loaded; the comparison window that follows is WPF. The program's one ActivityManager
    /// runs the activities that the window starts (documentation generation).
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            using (new ActivityManager())
            {
                if (args.Length > 0)
                {
                    OpenResults(args[0]);
                    return;
                }

                var manifest = AskForComparison();
                if (manifest != null)
                {
                    Compare(manifest);
                }
            }
        }

        private static ComparisonManifest AskForComparison()
        {
            using (var wizard = new NewCompareScenario())
            {
                return wizard.ShowDialog() == DialogResult.OK ? wizard.Manifest : null;
            }
        }

        private static void Compare(ComparisonManifest manifest)
        {
            ComparisonWindow.Run(new MainViewModel(manifest));
        }

        private static void OpenResults(string fileName)
        {
            // The saved comparison manifest names its providers, which are found beside the program.
            var results = new ResultManifest();
            results.LoadContentFrom(fileName);
            ComparisonWindow.Run(new MainViewModel(results));
        }
    }
}
