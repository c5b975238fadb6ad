/*
 * View model for a list of test element sources. The constructor registers with the default MVVM
 * Light messenger for SetSourcesWindowContentMessage, using its own InstanceId as the token, so it
 * only receives messages sent with that token. A received message replaces Title and Sources and
 * stores the designer's instance id. GoToSourceCommand then walks up from the chosen item's test
 * object to the nearest Test, TestSuite or TestGroup, and sends a SetDesignerSelectionsMessage
 * tokened with that stored designer id.
 */
namespace GarbeNix.LegiTest.Core.Refactoring
{
    #region Using Directives

    using System;
    using System.Collections.ObjectModel;

    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;

    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Messages;
    using GarbeNix.LegiTest.Core.Wrappers;
    using GarbeNix.UI.Sql.ViewModels;

    #endregion

    public class FindSourcesViewModel : AlsavioViewModelBase
    {
        #region Constants

        private const string SelectedItemPropertyName = "SelectedItem";

        #endregion

        #region Fields

        private string _title;

        private TestElementSourceItem _selectedItem;

        /// <summary>
        /// Token for outgoing selection messages. It is Guid.Empty until the first content message
        /// arrives.
        /// </summary>
        private Guid _testSuitDesignerViewModelInstanceId;

        #endregion

        #region Constructors and Destructors

        public FindSourcesViewModel()
        {
            this._title = string.Empty;
            this.Sources = new ObservableCollection<TestElementSourceItem>();
            this.GoToSourceCommand = new RelayCommand<TestElementSourceItem>(this.GoToSource);
            this._testSuitDesignerViewModelInstanceId = Guid.Empty;

            // Senders must use this view model's InstanceId as the token. FindSourcesControl
            // exposes that id as ViewModelInstanceId.
            Messenger.Default.Register<SetSourcesWindowContentMessage>(
                this, 
                this.InstanceId, 
                this.OnSetSourcesWindowContentMessageReceived);
        }

        #endregion

        #region Public Properties

        public ObservableCollection<TestElementSourceItem> Sources { get; }

        public string Title
        {
            get
            {
                return this._title;
            }

            set
            {
                if (value == this._title)
                {
                    return;
                }

                this._title = value;
                this.RaisePropertyChanged("Title");
            }
        }

        #endregion

        #region Methods

        private void GoToSource(TestElementSourceItem item)
        {
            if (item == null)
            {
                return;
            }

            // If the walk up the Parent chain reaches null without finding a container, no message
            // is sent.
            var testContainer = FindClosestAncestorTestContainer(item.SourceTestObject);
            if (testContainer == null)
            {
                return;
            }

            Messenger.Default.Send(
                new SetDesignerSelectionsMessage(testContainer, item.SourceTestObject), 
                this._testSuitDesignerViewModelInstanceId);
        }
        #endregion

        #region Public Properties

        public TestElementSourceItem SelectedItem
        {
            get
            {
                return this._selectedItem;
            }

            set
            {
                if (ReferenceEquals(this._selectedItem, value))
                {
                    return;
                }

                this._selectedItem = value;
                this.RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        public RelayCommand<TestElementSourceItem> GoToSourceCommand { get; private set; }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the object itself if it is already a Test, TestSuite or TestGroup, and returns
        /// null for a null input.
        /// </summary>
        private static ITestObject FindClosestAncestorTestContainer(ITestObject testObject)
        {
            var current = testObject;

            while (current != null
                   && current.TestObjectType != TestObjectType.Test
                   && current.TestObjectType != TestObjectType.TestSuite
                   && current.TestObjectType != TestObjectType.TestGroup)
            {
                current = current.Parent;
            }

            return current;
        }

        private void OnSetSourcesWindowContentMessageReceived(SetSourcesWindowContentMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            // Sources is cleared before the new items are added, so earlier content is replaced
            // rather than appended. SelectedItem is not reset here.
            this.Sources.Clear();
            this.Title = message.Title;
            message.Sources.Each(this.Sources.Add);
            // Later GoToSource calls target the designer named in the most recent message.
            this._testSuitDesignerViewModelInstanceId = message.TestSuiteDesignerViewModelInstanceId;
        }

        #endregion
    }
}
