namespace GarbeNix.LegiTest.Core.Events {
    using System;
    using System.Collections.Generic;

    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>
    /// Contains information about a change in selection of <see cref="IInstantiableComponent"/> objects.
    /// </summary>
    public class InstantiableComponentSelectionChangedEventArgs : EventArgs {

        /// <summary>
        /// Only ForceShow can change after construction; the suite and both lists are fixed by the
        /// constructor.
        /// </summary>
        private ITestSuite owningSuite;
        /// <summary>
        /// Both lists are always non-null, so handlers can enumerate them without null checks.
        /// </summary>
        private IList<IInstantiableComponent> addedSelectedElements;
        private IList<IInstantiableComponent> removedSelectedElements;

        /// <summary>
        /// Initializes a new instance of the <see cref="InstantiableComponentSelectionChangedEventArgs"/> class.
        /// </summary>
        /// <param name="owningSuite">The owning suite.</param>
        /// <param name="addedSelectedElements">The added selected elements.</param>
        /// <param name="removedSelectedElements">The removed selected elements.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="owningSuite"/> was a null reference.
        /// <para>- or -</para>
        /// <paramref name="addedSelectedElements"/> was a null reference.
        /// <para>- or -</para>
        /// <paramref name="removedSelectedElements"/> was a null reference.
        /// </exception>
        public InstantiableComponentSelectionChangedEventArgs(ITestSuite owningSuite, IList<IInstantiableComponent> addedSelectedElements,
            IList<IInstantiableComponent> removedSelectedElements) {
            if (owningSuite == null) {
                throw new ArgumentNullException("owningSuite");
            }
            // Empty lists are accepted; a change that only adds or only removes passes an empty
            // list for the other side.
            if (addedSelectedElements == null) {
                throw new ArgumentNullException("addedSelectedElements");
            }
            if (removedSelectedElements == null) {
                throw new ArgumentNullException("removedSelectedElements");
            }
            // The lists are stored by reference, so changes the raiser makes to them later are
            // visible to handlers.
            this.OwningSuite = owningSuite;
            this.AddedSelectedElements = addedSelectedElements;
            this.RemovedSelectedElements = removedSelectedElements;
        }

        /// <summary>
        /// Gets or sets a value indicating whether to force the test to show.
        /// </summary>
        /// <value>
        ///   <c>true</c> if show should be forced; otherwise, <c>false</c>.
        /// </value>
        public bool ForceShow { get; set; }

        /// <summary>
        /// Gets the added selected elements.
        /// </summary>
        /// <value>
        /// The added selected elements.
        /// </value>
        public IList<IInstantiableComponent> AddedSelectedElements {
            get { return this.addedSelectedElements; }
            private set { this.addedSelectedElements = value; }
        }

        /// <summary>
        /// Gets the owning suite.
        /// </summary>
        /// <value>
        /// The owning suite.
        /// </value>
        public ITestSuite OwningSuite {
            get { return this.owningSuite; }
            private set { this.owningSuite = value; }
        }

        /// <summary>
        /// Gets the removed selected elements.
        /// </summary>
        /// <value>
        /// The removed selected elements.
        /// </value>
        public IList<IInstantiableComponent> RemovedSelectedElements {
            get { return this.removedSelectedElements; }
            private set { this.removedSelectedElements = value; }
        }
    }
}
