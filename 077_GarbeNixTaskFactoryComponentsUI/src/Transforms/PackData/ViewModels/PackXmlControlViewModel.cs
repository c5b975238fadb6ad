/*
 * View model for the XML template options dialog, with one bindable setting that defaults to
 * false. On OK it sends an options dictionary holding that setting, together with the Xml template
 * type, through the MVVM Light default messenger. It then raises RequestClose so the view can
 * close.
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
    public class PackXmlControlViewModel : ViewModelBase, IPackDataTemplateControl
    {
        private bool _useAttributesForColumns;

        private RelayCommand _closeCommand;

        public PackXmlControlViewModel()
        {
            OkCommand =  new RelayCommand(Ok);
        }

        /// <summary>
        /// A new single-key dictionary is built on every read, so it holds the current flag value.
        /// </summary>
        public Dictionary<string, object> Options
        {
            get
            {
                return new Dictionary<string, object>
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
                // The change notification fires on every assignment, even when the value is the
                // same.
                RaisePropertyChanged(() => UseAttributesForColumns);
            }
        }

        /// <summary>
        /// Gets the OkCommand.
        /// </summary>
        public System.Windows.Input.ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // The message is sent before RequestClose is raised, so receivers get the options
            // before the view closes.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum.Xml, Options));
            Close();
        }

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public System.Windows.Input.ICommand CloseCommand
        {
            get
            {
                // The command is created on first access and reused after that; because CanClose
                // always returns true, it can always run.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        public event EventHandler RequestClose;

        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }
    }
}
