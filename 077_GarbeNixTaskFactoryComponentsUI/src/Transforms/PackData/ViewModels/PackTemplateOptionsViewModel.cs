/*
 * Host view model for the template options dialog. It picks a type-specific child view model from
 * the template type it was given, and its own OK command sends that type with the child's current
 * options through the MVVM Light default messenger. It then raises RequestClose for the view.
 */
using System;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.Components.Transforms.PackData;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    public class PackTemplateOptionsViewModel : ViewModelBase
    {
        private readonly PackDataTransform.TemplateTypeEnum _type;

        private IPackDataTemplateControl _controlViewModel;

        private RelayCommand _closeCommand;

        public PackTemplateOptionsViewModel(PackDataTransform.TemplateTypeEnum type)
        {
            _type = type;
            // The child view model is created once, here in the constructor, from the type passed
            // in.
            _controlViewModel = GetControlViewModel(type);
            OkCommand = new RelayCommand(Ok);
        }


        private IPackDataTemplateControl GetControlViewModel(PackDataTransform.TemplateTypeEnum type)
        {
            switch (type)
            {
                case PackDataTransform.TemplateTypeEnum.Delimited:
                    return new PackDelimitedControlViewModel();

                case PackDataTransform.TemplateTypeEnum.Xml:
                    return new PackXmlControlViewModel();

                // Any type other than Xml gets the delimited view model, but _type keeps the value
                // passed in, so the message sent later carries that type with delimited options.
                default:
                    return new PackDelimitedControlViewModel();
            }
        }

        /// <summary>
        /// Replacing the child changes the options that Ok sends, but not the template type, which
        /// stays fixed from construction.
        /// </summary>
        public IPackDataTemplateControl ControlViewModel
        {
            get
            {
                return _controlViewModel;
            }
            set
            {
                _controlViewModel = value;
                RaisePropertyChanged(() => ControlViewModel);
            }
        }

        /// <summary>
        /// Gets the OkCommand.
        /// </summary>
        public System.Windows.Input.ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // The child's Options are read when OK is clicked, so they reflect the latest edits
            // bound in the view.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(_type, _controlViewModel.Options));
            Close();
        }

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public System.Windows.Input.ICommand CloseCommand
        {
            get
            {
                // The command is created on first access and then reused.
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
