using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// Holds state throughout the interactive wizard process.
    /// </summary>
    public class DataComparisonInfo
    {
        /// <summary>
        /// Set later by the wizard; null until then, and nothing in this class creates it.
        /// </summary>
        private ITest _shadowTest;

        private readonly ComparisonManifest _manifest;

        private DataComparisonSourceInfo _expected = null;

        private DataComparisonSourceInfo _actual = null;

        private readonly IEnumerable<ConnectionWrapper> _availableConnections;

        private readonly IEnumerable<IElementFactory<ITestAsset>> _connectionFactories;

        private readonly Func<IGridDataProvider, ConnectionWrapper> _createNewConnection;

        /// <summary>
        /// Initializes a new instance of the <see cref="DataComparisonInfo"/> class.
        /// </summary>
        /// <param name="manifest">The manifest.</param>
        /// <param name="availableConnections">The available connections.</param>
        /// <param name="expected">The expected.</param>
        /// <param name="actual">The actual.</param>
        /// <param name="createNewConnection">Creates a new connection if asked to do so:<br />
        /// The function takes a IGridDataProvider and returns the wrapper information<br />
        /// (which becomes set to <see cref="ConnectionWrapper.DataProvider"/> property.</param>
        /// <param name="connectionFactories">The factories used for connect</param>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Considered.")]
        public DataComparisonInfo(ComparisonManifest manifest, IEnumerable<ConnectionWrapper> availableConnections,
            DataComparisonSourceInfo expected, DataComparisonSourceInfo actual, Func<IGridDataProvider, ConnectionWrapper> createNewConnection, IEnumerable<IElementFactory<ITestAsset>> connectionFactories)
        {
            // The manifest is stored as given, with no null check, so a null manifest only
            // surfaces when a caller reads Manifest.
            _manifest = manifest;
            // Either side may be null at construction; the wizard steps fill them in later through
            // the setters.
            Expected = expected;
            Actual = actual;
            // Also stored unchecked; callers must test CreateNewConnection for null before
            // invoking it.
            _createNewConnection = createNewConnection;

            // The sequence is copied into a list so that later changes to the caller's collection,
            // or repeated lazy enumeration, cannot alter what the wizard offers; null becomes an
            // empty list, so AvailableConnections is never null.
            var connections = availableConnections != null ? availableConnections.ToList() : null;
            if (connections == null)
            {
                connections = new List<ConnectionWrapper>();
            }

            _availableConnections = connections;

            // Same rule as the connections: copied once, and null turns into an empty list so
            // ConnectionFactories can be enumerated without a check.
            var factories = connectionFactories != null ? connectionFactories.ToList() : null;
            if (factories == null)
            {
                factories = new List<IElementFactory<ITestAsset>>();
            }

            _connectionFactories = factories;

            // setup some initial defaults
            ActualTimeout = ExpectedTimeout = 30;
        }

        /// <summary>
        /// Gets or sets the comparison manifest id.
        /// </summary>
        /// <value>The comparison manifest id.</value>
        public Guid ComparisonManifestId { get; set; }

        /// <summary>
        /// Gets or sets the id for the expected grid loader
        /// </summary>
        public Guid ExpectedGridLoaderId { get; set; }

        /// <summary>
        /// Gets or sets the id for the actual grid loader
        /// </summary>
        public Guid ActualGridLoaderId { get; set; }

        /// <summary>
        /// Gets or sets the id for the comparison assertion
        /// </summary>
        public Guid ComparisonAssertionId { get; set; }

        /// <summary>
        /// Gets or sets the shadow test.
        /// </summary>
        /// <value>The shadow test.</value>
        public ITest ShadowTest
        {
            // Plain pass-through; assigning does not notify or validate.
            get
            {
                return _shadowTest;
            }

            set
            {
                _shadowTest = value;
            }
        }

        /// <summary>
        /// Gets the manifest.
        /// </summary>
        /// <value>The manifest.</value>
        public ComparisonManifest Manifest
        {
            get { return _manifest; }
        }

        /// <summary>
        /// Gets or sets the expected.
        /// </summary>
        /// <value>The expected.</value>
        public DataComparisonSourceInfo Expected
        {
            get
            {
                return _expected;
            }
            set
            {
                _expected = value;
            }
        }

        /// <summary>
        /// Gets or sets the actual.
        /// </summary>
        /// <value>The actual.</value>
        public DataComparisonSourceInfo Actual
        {
            get
            {
                return _actual;
            }
            set
            {
                _actual = value;
            }
        }

        /// <summary>
        /// Gets the connection wrappers for the available connections.
        /// </summary>
        /// <value>The connection wrappers.</value>
        public IEnumerable<ConnectionWrapper> AvailableConnections
        {
            // Exposed as IEnumerable, but the instance is the List built in the constructor, so a
            // caller casting it could still modify it.
            get { return _availableConnections; }
        }

        /// <summary>
        /// Gets the connection factories.
        /// </summary>
        /// <value>The connection factories.</value>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public IEnumerable<IElementFactory<ITestAsset>> ConnectionFactories
        {
            get { return _connectionFactories; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [ignore expected only rows].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [ignore expected only rows]; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreExpectedOnlyRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [ignore actual only rows].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [ignore actual only rows]; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreActualOnlyRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [ignore different rows].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [ignore different rows]; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreDifferentRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [ignore aggregates out of tolerance].
        /// </summary>
        /// <value>
        /// 	<c>true</c> if [ignore aggregates out of tolerance]; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreAggregatesOutOfTolerance { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [is disk based].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [is disk based]; otherwise, <c>false</c>.
        /// </value>
        public bool IsDiskBased { get; set; }

        /// <summary>
        /// Gets or sets the expected timeout (in seconds)
        /// </summary>
        /// <value>The expected timeout.</value>
        public int ExpectedTimeout { get; set; }

        /// <summary>
        /// Gets or sets the actual timeout (in seconds)
        /// </summary>
        /// <value>The actual timeout.</value>
        public int ActualTimeout { get; set; }

        /// <summary>
        /// Gets the create new connection.
        /// </summary>
        /// <value>The create new connection.</value>
        public Func<IGridDataProvider, ConnectionWrapper> CreateNewConnection
        {
            // May be null if the constructor was given null.
            get { return _createNewConnection; }
        }
    }
}
