/*
 * Turns one element factory or wizard factory into a bindable menu entry. Each constructor copies
 * the factory's name, category and icon, and it wires ClickAction to send a message carrying that
 * factory on the MVVM Light default messenger. The four constructors differ only in the factory
 * type and in which message, or which message slot, carries it. PayloadObject defers to the
 * factory's create method.
 */
using System;
using System.Globalization;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.VsExtension.Messages;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Represents a menu item that has a payload resolver that, when called, returns a new asset that should 
    /// be infused into the current suite model.  This action is accomplished via a message bus.
    /// </summary>
    public class MessageMenuItem
    {
        /// <summary>
        /// Bound to the factory's Create or CreateWizard method during construction.
        /// </summary>
        private readonly Func<object> _payloadCreator;

        /// <summary>
        /// A null factory throws ArgumentNullException before any property is set, and every
        /// constructor does the same.
        /// </summary>
        public MessageMenuItem(IElementFactory<ITestAsset> elementFactory)
        {
            if (elementFactory == null)
            {
                throw new ArgumentNullException("elementFactory");
            }

            Name = elementFactory.Name;
            TestCategory = elementFactory.TestCategory;
            IconGeometry = elementFactory.IconGeometry;

            // Assets travel in the middle of the three message slots; step actions use the last
            // slot and assertions the first.
            ClickAction = () => Messenger.Default.Send(new AddItemToTestSuiteMessage(null, elementFactory, null));

            _payloadCreator = elementFactory.Create;
        }

        public MessageMenuItem(IElementFactory<ITestStepAction> elementFactory)
        {
            if (elementFactory == null)
            {
                throw new ArgumentNullException("elementFactory");
            }

            Name = elementFactory.Name;
            TestCategory = elementFactory.TestCategory;
            IconGeometry = elementFactory.IconGeometry;

            ClickAction = () => Messenger.Default.Send(new AddItemToTestSuiteMessage(null, null, elementFactory));

            _payloadCreator = elementFactory.Create;
        }

        public MessageMenuItem(IElementFactory<ITestAssertion> elementFactory)
        {
            if (elementFactory == null)
            {
                throw new ArgumentNullException("elementFactory");
            }

            Name = elementFactory.Name;
            TestCategory = elementFactory.TestCategory;
            IconGeometry = elementFactory.IconGeometry;

            ClickAction = () => Messenger.Default.Send(new AddItemToTestSuiteMessage(elementFactory, null, null));

            _payloadCreator = elementFactory.Create;
        }

        /// <summary>
        /// Creates a menu item whose payload is a wizard created by the given wizard factory.
        /// </summary>
        /// <param name="wizardFactory">The wizard factory.</param>
        public MessageMenuItem(ITestSuiteWizardFactory wizardFactory)
        {
            if (wizardFactory == null)
            {
                throw new ArgumentNullException("wizardFactory");
            }

            Name = wizardFactory.Name;
            TestCategory = wizardFactory.TestCategory;
            // The wizard factory's geometry is turned into an invariant-culture string to fit the
            // string property, and a null geometry becomes an empty string rather than null.
            IconGeometry = wizardFactory.IconGeometry != null 
                ? wizardFactory.IconGeometry.ToString(CultureInfo.InvariantCulture) 
                : string.Empty;

            ClickAction = () => Messenger.Default.Send(new AddWizardToTestSuiteMessage(wizardFactory));
            _payloadCreator = wizardFactory.CreateWizard;
        }

        /// <summary>
        /// Calls the factory again on every read, so nothing is cached here.
        /// </summary>
        public object PayloadObject
        {
            get
            {
                return _payloadCreator();
            }
        }

        public string Name { get; private set; }

        public ITestCategory TestCategory { get; private set; }

        public string IconGeometry { get; private set; }

        public Action ClickAction { get; private set; }
    }
}
