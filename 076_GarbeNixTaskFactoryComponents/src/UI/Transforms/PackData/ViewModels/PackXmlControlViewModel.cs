/*
 * View model behind the XML options control, holding the single UseAttributesForColumns flag and
 * raising property-changed when it changes. On OK it sends a TemplateCreateOptionsDefinedMessage
 * of type Xml with that flag through the default messenger. It then raises RequestClose.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    using System.Windows.Input;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using Messages;
    using global::GarbeNix.TaskFactory.Components.Transforms.PackData;

    public class PackXmlControlViewModel : ViewModelBase, IPackDataTemplateControl
    {
        /// <summary>
        /// Defaults to false, matching XmlTemplateGenerator when the key is absent, so columns
        /// become child elements.
        /// </summary>
        private bool _useAttributesForColumns;
        private RelayCommand _closeCommand;

        public PackXmlControlViewModel()
        {
            OkCommand = new RelayCommand(Ok);
        }

        public System.Collections.Generic.Dictionary<string, object> Options
        {
            get
            {
                // The dictionary is rebuilt on every read. Its key is the one XmlTemplateGenerator
                // reads with Convert.ToBoolean, and the value is the boxed bool.
                return new System.Collections.Generic.Dictionary<string, object>
                {
                    {"UseAttributesForColumns", UseAttributesForColumns}
                };
            }
        }

        public bool UseAttributesForColumns
        {
            get
            {
                return _useAttributesForColumns;
            }

            set
            {
                _useAttributesForColumns = value;
                RaisePropertyChanged(() => UseAttributesForColumns);
            }
        }

        public ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // Options are read when OK runs, so the message carries the flag's current value.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum.Xml, Options));
            Close();
        }

        #region CloseCommand

        /// <summary>
        /// Get the CloseCommand.
        /// </summary>
        public ICommand CloseCommand
        {
            get
            {
                if (_closeCommand == null)
                {
                    // The command is built once on first read. CanClose always returns true, so
                    // closing is always enabled.
                    _closeCommand = new RelayCommand(Close, CanClose);
                }
                return _closeCommand;
            }
        }

        /// <summary>
        /// Occurs when the view should be closed.
        /// </summary>
        public event System.EventHandler RequestClose;
        
        /// <summary>
        /// Closes the view.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                // With no handler attached, Close does nothing.
                RequestClose.Invoke(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Determines whether the view can be closed.
        /// </summary>
        public virtual bool CanClose()
        {
            return true;
        }

        #endregion
    }
}
