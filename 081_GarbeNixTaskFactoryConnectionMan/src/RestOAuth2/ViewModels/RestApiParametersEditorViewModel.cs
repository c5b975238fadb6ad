/*
 * Backs an editor for REST API parameters that works in one of two modes, chosen by the
 * constructor: parameters of a single endpoint, or parameters of a whole connection configuration.
 * OK broadcasts the edited collection through the MVVM Light default messenger, pairing it with
 * whichever target was supplied, then raises RequestClose so the view can close.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages;
using GarbeNix.TaskFactory.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.ViewModels
{
    public class RestApiParametersEditorViewModel : BaseViewModel
    {
        public IRestApiEndPoint _endpoint = null;
        private readonly RestConnectionConfiguration _configuration;
        private readonly ITfDialogService _dialog;

        /// <summary>
        /// Endpoint mode leaves _configuration null, which is how OK picks the endpoint message.
        /// </summary>
        public RestApiParametersEditorViewModel(IList<RestApiParameterWithValue> parameters, IRestApiEndPoint endpoint, ITfDialogService dialog)
        {
            _dialog = dialog;
            OKCommand = new RelayCommand(OK);
            _endpoint = endpoint;

            // The new collection holds the caller's items, but adding or removing rows does not
            // change the passed list.
            Parameters = new ObservableCollection<RestApiParameterWithValue>(parameters);
        }

        public RestApiParametersEditorViewModel(RestConnectionConfiguration configuration, ITfDialogService dialog)
        {
            _configuration = configuration;
            _dialog = dialog;
            OKCommand = new RelayCommand(OK);

            // Each configuration parameter is wrapped in a new RestApiParameterWithValue, so the
            // editor binds to wrappers rather than the configuration's own list.
            Parameters = new ObservableCollection<RestApiParameterWithValue>(configuration.Parameters.Select(x => new RestApiParameterWithValue(x)));
        }

        public ObservableCollection<RestApiParameterWithValue> Parameters { get; private set; }

        public RelayCommand OKCommand { get; private set; }
        private void OK()
        {
            if (_configuration != null)
            {
                Messenger.Default.Send(new RestApiParametersSetMessage(Parameters, _configuration));
            }
            else
            {
                Messenger.Default.Send(new RestApiEndpointParameterSetMessage(Parameters, _endpoint));
            }

            RequestClose(this, null);
        }

        /// <summary>
        /// Starting with an empty delegate lets OK raise the event even when no view has
        /// subscribed.
        /// </summary>
        public event EventHandler RequestClose = delegate { }; 
        public virtual void Close() 
        {
            if (RequestClose != null) 
                RequestClose(this, null); 
        } 
    }
}
