/*
 * View model for the outer template options dialog. From the template type it picks a nested
 * control view model that holds the type-specific settings. On OK it sends the type together with
 * that control's options as a TemplateCreateOptionsDefinedMessage, then raises RequestClose.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    using System;
    using System.Windows.Input;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;
    using global::GarbeNix.TaskFactory.Components.Transforms.PackData;
    using Messages;

    public class PackTemplateOptionsViewModel : ViewModelBase
    {
        private readonly PackDataTransform.TemplateTypeEnum _type;

        public PackTemplateOptionsViewModel(PackDataTransform.TemplateTypeEnum type)
        {
            _type = type;
            // This runs before OkCommand is set, so the control already exists for any later Ok.
            _controlViewModel = GetControlViewModel(type);
            OkCommand = new RelayCommand(Ok);
        }

        /// <summary>
        /// Ok reads this field at call time, so a control assigned through ControlViewModel
        /// supplies the options sent. A null control makes Ok throw.
        /// </summary>
        private IPackDataTemplateControl _controlViewModel;
        private RelayCommand _closeCommand;
        public IPackDataTemplateControl ControlViewModel
        {
            get { return _controlViewModel; }
            set
            {
                _controlViewModel = value;
                RaisePropertyChanged(() => ControlViewModel);
            }
        }

        public ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // The message uses this dialog's _type, not the fixed type the nested control sends
            // from its own OkCommand.
            Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(_type, _controlViewModel.Options));
            Close();
        }

        private IPackDataTemplateControl GetControlViewModel(PackDataTransform.TemplateTypeEnum type)
        {
            switch (type)
            {
                case PackDataTransform.TemplateTypeEnum.Delimited:
                    return new PackDelimitedControlViewModel();
                case PackDataTransform.TemplateTypeEnum.Xml:
                    return new PackXmlControlViewModel();
                // Any type other than Delimited and Xml, Json included, gets the delimited
                // control.
                default:
                    return new PackDelimitedControlViewModel();
            }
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
                    // The command is built once on first read; CanClose is always true.
                    _closeCommand = new RelayCommand(Close, CanClose);
                }
                return _closeCommand;
            }
        }

        /// <summary>
        /// Occurs when the view should be closed.
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Closes the view.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                // Close does nothing when no handler is attached.
                RequestClose(this, EventArgs.Empty);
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
