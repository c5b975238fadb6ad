/*
 * Backs the parameter editor in one of two modes, chosen by constructor: editing the parameters of
 * a REST connection configuration, or editing values for one endpoint's parameters. The user edits
 * the Parameters collection, and OKCommand sends the result on the default Messenger with the
 * configuration or the endpoint attached, then raises RequestClose so the owning window can close.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest.ViewModels
{
    public class RestApiParametersEditorViewModel : ViewModelBase
    {
        /// <summary>
        /// Starts with an empty handler, so raising it in OK never hits a null delegate even when
        /// no window has subscribed.
        /// </summary>
        public event EventHandler RequestClose = (a, c) => { };
        public IRestApiEndPoint _endpoint;
        private readonly RestConnectionConfiguration _configuration;
        private readonly DialogService _dialog;
        
        public RestApiParametersEditorViewModel(IList<RestApiParameterWithValue> parameters, IRestApiEndPoint endpoint, DialogService dialog)
        {
            _dialog = dialog;
            OKCommand = new RelayCommand(OK);
            _endpoint = endpoint;
            Parameters = new ObservableCollection<RestApiParameterWithValue>(parameters);
        }

        /// <summary>
        /// Configuration mode: each configured parameter is wrapped in a new
        /// RestApiParameterWithValue, and _endpoint stays null.
        /// </summary>
        public RestApiParametersEditorViewModel(RestConnectionConfiguration configuration, DialogService dialog)
        {
            _configuration = configuration;
            _dialog = dialog;
            OKCommand = new RelayCommand(OK);
            Parameters = new ObservableCollection<RestApiParameterWithValue>(configuration.Parameters.Select(x=>new RestApiParameterWithValue(x)));
        }

        /// <summary>
        /// This will hold the input for all the parameters.
        /// </summary>
        public ObservableCollection<RestApiParameterWithValue> Parameters { get; private set; }

        public RelayCommand OKCommand { get; private set; }

        private void OK()
        {
            // A non-null configuration means the configuration constructor was used; the endpoint
            // constructor leaves it null, so the message type is chosen here.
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

        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose(this, null);
            }
        }
    }
}
