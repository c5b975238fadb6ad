using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Wizards.InteractiveComparison;

namespace GarbeNix.LegiTest.Core.Helper.DataDrivenTesting
{
    /// <summary>
    /// Responsible for handling the administration
    /// associated with the DataDrivenTesting Dialog business layer mapping.
    /// </summary>
    public class DataDrivenTestSource
    {
        private readonly IDataDrivenDataTarget _target;
        private readonly IList<ConnectionWrapper> _availableConnections;

        /// <summary>
        /// Required Constructor of the DataDrivenTestSource
        /// </summary>
        /// <param name="target">Data Driven Test Case, IFileWriter Target</param>
        /// <exception cref="System.ArgumentNullException">If target is null: Logical Flow Error: Unhandled Data Management State</exception>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Considered.")]
        public DataDrivenTestSource(IDataDrivenDataTarget target)
        {
            // The target is required; both owner lookups below depend on it.
            if (target == null)
            {
                throw new System.ArgumentNullException("target");
            }

            _target = target;
            _availableConnections = new List<ConnectionWrapper>();

            // Only because of infrastructure, include internal datasources.
            var testSuite = target.EffectiveOwningSuite() as ITestAssetContainer;
            if (testSuite != null)
            {
                testSuite
                    .Assets
                    .OfType<IGridDataProvider>()
                    .Select(x => new ConnectionWrapper(x))
                    .Each(AvailableConnections.Add);
            }

            var group = target.EffectiveOwningGroup() as ITestAssetContainer;

            // With no owning group, the list holds only the suite's providers, or is empty if
            // neither owner is an asset container.
            if (group == null) return;

            group
                .Assets
                .OfType<IGridDataProvider>()
                .Select(x => new ConnectionWrapper(x))
                .Each(AvailableConnections.Add);
        }

        /// <summary>
        /// Gets The DataDrivenTestCase associated to the architecture, so if someone wants to
        /// implement the specfic interface they can have a seamless interface.
        /// </summary>
        public IDataDrivenDataTarget Target
        {
            get { return _target; }
        }

        /// <summary>
        /// Gets the Available Connections that are on the Test Suite.  One is always selected, there is no null connection.
        /// </summary>
        public IList<ConnectionWrapper> AvailableConnections
        {
            // The returned list is the live instance, so callers' additions and removals change
            // this source directly.
            get { return _availableConnections; }
        }
    }
}
