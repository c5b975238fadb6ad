using System.Windows;

namespace LicenseManager
{
    /// <summary>
    /// The licence manager program: its generated Main starts the application, which opens the
    /// LicenseManagerWindow.
    /// </summary>
    public partial class App : Application
    {
    }
}
