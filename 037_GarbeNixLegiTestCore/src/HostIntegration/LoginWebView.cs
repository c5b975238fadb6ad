using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.LegiTest.HostIntegration.Views
{
    /// <summary>
    /// The sign-in window for LegiTest Online. The online sign-in service can't be reached from here, so the
    /// window names the authority it would sign in at and closes with an unsuccessful <see cref="Result"/>.
    /// </summary>
    public class LoginWebView : Window
    {
        public LoginWebView(OidcSettings settings)
        {
            Settings = settings;
            Result = new LoginResult { Success = false };

            Title = "Sign in";
            Width = 420;
            Height = 160;
            ShowInTaskbar = false;

            var panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new TextBlock
            {
                Text = "Signing in at " + (settings?.Authority ?? string.Empty) + " is not available.",
                TextWrapping = TextWrapping.Wrap
            });
            var close = new Button { Content = "Close", IsCancel = true, IsDefault = true, MinWidth = 75, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0) };
            close.Click += (s, e) => Close();
            panel.Children.Add(close);
            Content = panel;
        }

        public OidcSettings Settings { get; private set; }

        public LoginResult Result { get; private set; }
    }
}
