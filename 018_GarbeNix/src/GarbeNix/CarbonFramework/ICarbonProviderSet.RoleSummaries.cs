namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a container of providers used in a round-trip Carbon process.
    /// </summary>
    public interface ICarbonProviderSet
    {
        /// <summary>
        /// Compares the trees read by ObjectReader.
        /// </summary>
        IComparisonProvider ComparisonProvider { get; }

        /// <summary>
        /// Matches objects across trees and generates their keys.
        /// </summary>
        IIdentificationProvider IdentificationProvider { get; }

        /// <summary>
        /// Reads a tree from the source.
        /// </summary>
        IObjectReader ObjectReader { get; }

        /// <summary>
        /// Writes objects back to the source.
        /// </summary>
        IObjectWriter ObjectWriter { get; }

        /// <summary>
        /// Synchronizes changes between the two trees.
        /// </summary>
        ISynchronizationProvider SynchronizationProvider { get; }
    }
}
