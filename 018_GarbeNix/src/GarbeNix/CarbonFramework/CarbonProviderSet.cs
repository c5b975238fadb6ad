using System;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Typical Carbon provider set.
    /// </summary>
    public class CarbonProviderSet : ICarbonProviderSet
    {
        #region Private Fields

        private IComparisonProvider _comparisonProvider;

        private IIdentificationProvider _identificationProvider;

        private IObjectReader _objectReader;

        private IObjectWriter _objectWriter;

        private ISynchronizationProvider _synchronizationProvider;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="CarbonProviderSet"/>.
        /// </summary>
        /// <param name="comparisonProvider">The comparison provider.</param>
        /// <param name="identificationProvider">The identification provider.</param>
        /// <param name="objectReader">The object reader.</param>
        /// <param name="objectWriter">The object writer.</param>
        /// <param name="synchronizationProvider">The synchronization provider.</param>
        public CarbonProviderSet(
            IComparisonProvider comparisonProvider, 
            IIdentificationProvider identificationProvider, 
            IObjectReader objectReader, 
            IObjectWriter objectWriter, 
            ISynchronizationProvider synchronizationProvider
            )
        {
            // Every provider is required, so a constructed set never exposes a null provider
            // through its properties.
            if (comparisonProvider == null)
                throw new ArgumentNullException("comparisonProvider");

            if (identificationProvider == null)
                throw new ArgumentNullException("identificationProvider");

            if (objectReader == null)
                throw new ArgumentNullException("objectReader");

            if (objectWriter == null)
                throw new ArgumentNullException("objectWriter");

            if (synchronizationProvider == null)
                throw new ArgumentNullException("synchronizationProvider");

            // The properties have private setters, so these assignments are the only place the
            // providers are set and the set stays fixed after construction.
            SynchronizationProvider = synchronizationProvider;
            ObjectWriter = objectWriter;
            ObjectReader = objectReader;
            IdentificationProvider = identificationProvider;
            ComparisonProvider = comparisonProvider;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the comparison provider.
        /// </summary>
        /// <value>
        /// The comparison provider.
        /// </value>
        public IComparisonProvider ComparisonProvider
        {
            get { return _comparisonProvider; }
            private set { _comparisonProvider = value; }
        }

        /// <summary>
        /// Gets the identification provider.
        /// </summary>
        /// <value>
        /// The identification provider.
        /// </value>
        public IIdentificationProvider IdentificationProvider
        {
            get { return _identificationProvider; }
            private set { _identificationProvider = value; }
        }

        /// <summary>
        /// Gets the object reader.
        /// </summary>
        /// <value>
        /// The object reader.
        /// </value>
        public IObjectReader ObjectReader
        {
            get { return _objectReader; }
            private set { _objectReader = value; }
        }

        /// <summary>
        /// Gets the object writer.
        /// </summary>
        /// <value>
        /// The object writer.
        /// </value>
        public IObjectWriter ObjectWriter
        {
            get { return _objectWriter; }
            private set { _objectWriter = value; }
        }

        /// <summary>
        /// Gets the synchronization provider.
        /// </summary>
        /// <value>
        /// The synchronization provider.
        /// </value>
        public ISynchronizationProvider SynchronizationProvider
        {
            get { return _synchronizationProvider; }
            private set { _synchronizationProvider = value; }
        }

        #endregion
    }
}
