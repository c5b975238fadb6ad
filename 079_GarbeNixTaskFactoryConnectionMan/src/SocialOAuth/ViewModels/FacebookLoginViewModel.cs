using System;
using System.Collections.Specialized;
using System.Windows.Input;
using System.Windows.Navigation;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    /// <summary>
    /// This class is the viewmodel of the FacebookLoginForm and is used to extract 
    /// the access token from the Uri in the browser control.
    /// </summary>
    public class FacebookLoginViewModel : ViewModelBase
    {
        #region Constructor
        public FacebookLoginViewModel()
        {
            // The command wraps the same method that the form calls directly from its Navigated
            // handler.
            NavigatedToCommand = new RelayCommand<NavigationEventArgs>(NavigatedTo);
        }
        #endregion

        #region Methods
        /// <summary>
        /// This code extracts the access token from the Uri of the browser control on the form.
        /// </summary>
        /// <param name="args"></param>
        public void NavigatedTo(NavigationEventArgs args)
        {
            if (args == null) return;
            if (args.Uri == null) return;
            // This prefix must match the redirect_uri sent by FacebookLoginForm. Every other page
            // the browser visits is ignored.
            if (args.Uri.ToString().StartsWith("https://www.facebook.com/connect/login_success.html"))
            {
                //param1=val1&param2=val2   Take everything past the question mark.
                NameValueCollection queryString = System.Web.HttpUtility.ParseQueryString(args.Uri.Query.Substring(1));
                // Keys in a NameValueCollection are unique, so at most one message is sent per
                // navigation.
                foreach (String s in queryString)
                {
                    if (s == "code")
                    {
                        // When code repeats, only the first value is sent. For example,
                        // "code=a&code=b" sends "a".
                        string code = queryString.GetValues(s)[0];
                        Messenger.Default.Send(new FacebookCodeReceivedMessage(code));
                    }
                }
            }
        }
        #endregion

        #region Properties
        public ICommand NavigatedToCommand { get; private set; }
        #endregion

    }
}
