/*
 * Watches the embedded browser's navigations during the Facebook login. Once the redirect lands on
 * the login-success page, it pulls the authorization code from the query string and broadcasts it
 * through the default MVVM Light messenger.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    using System;
    using System.Windows.Input;
    using System.Windows.Navigation;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;

    public class FacebookLoginViewModel : ViewModelBase
    {
        public FacebookLoginViewModel()
        {
            this.NavigatedToCommand = new RelayCommand<NavigationEventArgs>(NavigatedTo);
        }

        public void NavigatedTo(NavigationEventArgs args)
        {
            if (args == null) return;
            if (args.Uri == null) return;

            if (args.Uri.ToString().StartsWith("https://www.facebook.com/connect/login_success.html"))
            {
                // Query starts with '?', which is cut off before parsing. For
                // login_success.html?code=abc&state=x the loop finds the key "code" and sends
                // "abc". If the key appears more than once, only its first value is sent.
                var nameValueCollection = System.Web.HttpUtility.ParseQueryString(args.Uri.Query.Substring(1));
                foreach (string k in nameValueCollection)
                {
                    if (k == "code")
                    {
                        var code = nameValueCollection.GetValues(k)[0];

                        Messenger.Default.Send(new FacebookCodeReceivedMessage(code));
                    }
                }
            }
        }

        public ICommand NavigatedToCommand { get; private set; }
    }
}
