namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides a set of methods that provide capabilities to a <see cref="ICarbonObject"/>.
    /// </summary>
    public interface ICarbonProviderSet
    {
        #region Properties

        /// <summary>
        /// Provides a method to compare values.
        /// </summary>
        IComparisonProvider ComparisonProvider { get; }

        /// <summary>
        /// Gets the identification provider.
        /// </summary>
        /// <value>
        /// The identification provider.
        /// </value>
        IIdentificationProvider IdentificationProvider { get; }

        /// <summary>
        /// Gets the object reader.
        /// </summary>
        /// <value>
        /// The object reader.
        /// </value>
        IObjectReader ObjectReader { get; }

        /// <summary>
        /// Gets the object writer.
        /// </summary>
        /// <value>
        /// The object writer.
        /// </value>
        IObjectWriter ObjectWriter { get; }

        /// <summary>
        /// Gets the synchronization provider.
        /// </summary>
        /// <value>
        /// The synchronization provider.
        /// </value>
        ISynchronizationProvider SynchronizationProvider { get; }

        #endregion
    }
}
