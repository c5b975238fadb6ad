using System;
using System.Windows;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.CarbonFramework.UI.ViewModel;

namespace CarbonCompare
{
    /// <summary>
    /// Asks for a comparison with the NewCompareScenario wizard, shows the comparison view for it
    /// and starts the comparison; closing the window ends the program.
    /// </summary>
    public class App : Application
    {
        [STAThread]
        public static void Main()
        {
            new App { ShutdownMode = ShutdownMode.OnMainWindowClose }.Run();
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            using (var wizard = new NewCompareScenario())
            {
                if (wizard.ShowDialog() != System.Windows.Forms.DialogResult.OK || wizard.Manifest == null)
                {
                    Shutdown();
                    return;
                }

                var viewModel = new MainViewModel(wizard.Manifest);
                MainWindow = new Window
                {
                    Title = wizard.Manifest.ComparisonName,
                    Content = new GarbeNix.CarbonFramework.UI.MainWindow { DataContext = viewModel }
                };
                MainWindow.Show();
                viewModel.StartProcess.Execute(null);
            }
        }
    }
}
