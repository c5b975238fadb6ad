/*
 * View model for the delimited template options dialog. It exposes the column delimiter, child row
 * delimiter and text qualifier as bindable properties, using the same defaults as the delimited
 * generator. On OK it packs them into an options dictionary, sends that with the Delimited
 * template type through the MVVM Light default messenger, and then asks its view to close through
 * RequestClose.
 */
using System;
using System.Collections.Generic;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.Transforms.PackData;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    public class PackDelimitedControlViewModel : ViewModelBase, IPackDataTemplateControl
    {
        private RelayCommand _closeCommand;

        private string _columnDelimiter = "|";

        private string _childRowDelimiter = "^";

        private string _textQualifier = "\"";

        public PackDelimitedControlViewModel()
        {
            OkCommand = new RelayCommand(Ok);
        }

        /// <summary>
        /// A new dictionary is built on every read, so it holds the values current at that moment.
        /// The keys must match the ones the delimited generator's constructor looks for.
        /// </summary>
        public Dictionary<string, object> Options
        {
            get
            {
                return new Dictionary<string, object>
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
                // The change notification fires on every assignment, even when the value is
                // unchanged.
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

        /// <summary>
        /// Gets the OkCommand.
        /// </summary>
        public System.Windows.Input.ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // The message goes out before Close, so receivers get the options while the dialog is
            // still open.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum.Delimited, Options));
            Close();
        }

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public System.Windows.Input.ICommand CloseCommand
        {
            get
            {
                // The command is created on first access and the same instance is reused after
                // that.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        public event EventHandler RequestClose;

        public virtual void Close()
        {
            if (RequestClose != null)
            {
                // Handlers get null as the event arguments here, not EventArgs.Empty.
                RequestClose(this, null);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }
    }
}
