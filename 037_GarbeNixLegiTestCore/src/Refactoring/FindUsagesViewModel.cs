/*
 * Backs a find-usages tree view. It listens on the messenger, under its own InstanceId token, for
 * a message that replaces the root tree items and title and records which test suite designer to
 * answer. Choosing a tree item through the command resolves it to a test or test group and sends a
 * selection message to that designer's token.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.ObjectModel;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    public class FindUsagesViewModel : AlsavioViewModelBase
    {
        private const string SelectedItemPropertyName = "SelectedItem";
        private string _title;
        private TreeItem _selectedItem;

        /// <summary>
        /// Stays Guid.Empty until the first content message arrives, and until then selection
        /// requests are dropped.
        /// </summary>
        private Guid _testSuitDesignerViewModelInstanceId;

        public FindUsagesViewModel()
        {
            _title = string.Empty;
            _testSuitDesignerViewModelInstanceId = Guid.Empty;
            RootItems = new ObservableCollection<TreeItem>();
            TrySelectUsageObjectCommand = new RelayCommand<TreeItem>(TrySelectUsageObject);
            // Because InstanceId is the token, only messages sent to that token fill this window.
            Messenger.Default.Register<SetUsagesWindowContentMessage>
                (this, InstanceId, OnSetUsagesWindowContentMessageReceived);
        }

        public ObservableCollection<TreeItem> RootItems { get; }
        public string Title
        {
            get { return _title; }
            private set
            {
                if (value == _title) return;

                _title = value;
                RaisePropertyChanged("Title");
            }
        }
        public TreeItem SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                if (_selectedItem == value) return;

                _selectedItem = value;
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }
        public RelayCommand<TreeItem> TrySelectUsageObjectCommand { get; set; }

        private void TrySelectUsageObject(TreeItem treeItem)
        {
            if (_testSuitDesignerViewModelInstanceId == Guid.Empty) return;

            var testObject = treeItem.Item as ITestObject;
            if (testObject == null) return;

            ITestElement testElement = null;
            // The designer is not asked to select an action or assert directly. It gets the
            // nearest Test or TestGroup ancestor, with the original item as the element: an Assert
            // under a Test yields that Test plus the Assert.
            if (testObject.TestObjectType == TestObjectType.Action
                || testObject.TestObjectType == TestObjectType.Assert)
            {
                testObject = FindClosestAncestorTestOrGroup(testObject);
                testElement = treeItem.Item as ITestElement;
            }

            // Null when an action or assert has no Test or TestGroup ancestor, so nothing is sent.
            if (testObject == null) return;

            Messenger.Default.Send(
                new SetDesignerSelectionsMessage(testObject, testElement),
                _testSuitDesignerViewModelInstanceId);
        }

        /// <summary>
        /// The walk starts at the object itself, so a Test or TestGroup returns itself, and it
        /// returns null if the Parent chain ends first.
        /// </summary>
        private static ITestObject FindClosestAncestorTestOrGroup(ITestObject testObject)
        {
            var currentObject = testObject;
            while (currentObject != null
                   && currentObject.TestObjectType != TestObjectType.TestGroup
                   && currentObject.TestObjectType != TestObjectType.Test)
            {
                currentObject = currentObject.Parent;
            }

            return currentObject;
        }

        private void OnSetUsagesWindowContentMessageReceived(SetUsagesWindowContentMessage message)
        {
            if (message == null) throw new ArgumentNullException("message");

            // Clearing first makes each message replace the previous tree instead of appending to
            // it.
            RootItems.Clear();
            Title = message.Title;
            message.UsagesTree.Each(RootItems.Add);
            _testSuitDesignerViewModelInstanceId = message.TestSuiteDesignerViewModelInstanceId;
        }
    }
}
