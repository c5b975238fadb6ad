/*
 * Watches the Facebook login browser for the redirect that carries the OAuth authorization code,
 * and broadcasts that code. NavigatedTo ignores null events, null URIs and any page other than the
 * login-success redirect. When the redirect's query has a code parameter, its first value is sent
 * as a FacebookCodeReceivedMessage through the default messenger.
 */
using System;
using System.Web;
using System.Windows.Input;
using System.Windows.Navigation;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    public class FacebookLoginViewModel : ViewModelBase
    {
        public FacebookLoginViewModel() {
            NavigatedToCommand =new RelayCommand<NavigationEventArgs>(NavigatedTo);
        }

        public void NavigatedTo(NavigationEventArgs args)
        {
            if (args == null) {
                return;
            }

            if (args.Uri == null) {
                return;
            }
            if (args.Uri.ToString().StartsWith("https://www.facebook.com/connect/login_success.html")) {
                // Substring(1) drops the leading '?' of Query. For example,
                // "...login_success.html?code=abc" gives "code=abc", and "abc" is sent.
                var valueCollection = HttpUtility.ParseQueryString(args.Uri.Query.Substring(1));
                foreach (var key in valueCollection) {
                    if (key.ToString() == "code") {
                        var code = valueCollection.GetValues(key.ToString())[0];
                        Messenger.Default.Send(new FacebookCodeReceivedMessage(code));
                    }
                }
            }
        }

        public ICommand NavigatedToCommand { get; private set; }
    }
}
