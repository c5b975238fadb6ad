/*
 * View model behind the delimited options control. It holds the column delimiter, child row
 * delimiter and text qualifier, raising property-changed on each edit for binding. When OK runs,
 * it sends a TemplateCreateOptionsDefinedMessage of type Delimited through the default messenger
 * and then raises RequestClose.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    using System.Windows.Input;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using Messages;
    using global::GarbeNix.TaskFactory.Components.Transforms.PackData;

    public class PackDelimitedControlViewModel : ViewModelBase, IPackDataTemplateControl
    {
        private RelayCommand _closeCommand;

        /// <summary>
        /// These defaults match DelimitedTemplateGenerator's, so an untouched form yields the same
        /// template as an empty options dictionary.
        /// </summary>
        private string _columnDelimiter = "|";
        private string _childRowDelimiter = "^";
        private string _textQualifier = "\"";

        public PackDelimitedControlViewModel()
        {
            OkCommand = new RelayCommand(Ok);
        }

        public System.Collections.Generic.Dictionary<string, object> Options
        {
            get
            {
                // A new dictionary is built on each read, so editing it does not feed back into
                // the properties. Its keys are exactly the ones DelimitedTemplateGenerator looks
                // up.
                return new System.Collections.Generic.Dictionary<string, object>
                {
                    {"ColumnDelimiter", ColumnDelimiter},
                    {"ChildRowDelimiter", ChildRowDelimiter},
                    {"TextQualifier", TextQualifier}
                };
            }
        }

        public string ColumnDelimiter
        {
            get
            {
                return _columnDelimiter;
            }

            set
            {
                _columnDelimiter = value;
                RaisePropertyChanged(() => ColumnDelimiter);
            }
        }
        
        public string ChildRowDelimiter
        {
            get
            {
                return _childRowDelimiter;
            }

            set
            {
                _childRowDelimiter = value;
                RaisePropertyChanged(() => ChildRowDelimiter);
            }
        }

        public string TextQualifier
        {
            get
            {
                return _textQualifier;
            }

            set
            {
                _textQualifier = value;
                RaisePropertyChanged(() => TextQualifier);
            }
        }

        public ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // Options are read at send time, so the message carries the values current when OK
            // runs. Close follows and does nothing if no RequestClose handler is attached.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum.Delimited, Options));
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
                // The command is created on first read and reused afterwards. CanClose always
                // returns true, so the command is always enabled.
                if (_closeCommand == null)
                {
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
                // The event args passed here are null, so handlers must not read them.
                RequestClose.Invoke(this, null);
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
