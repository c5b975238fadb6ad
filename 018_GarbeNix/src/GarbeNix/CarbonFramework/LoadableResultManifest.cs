/*
 * Pairs a left and right LoadableResultSource under a comparison name and builds a
 * ComparisonManifest from the two sources' provider ids and creation parameters.
 */
using System;

namespace GarbeNix.CarbonFramework
{
    public class LoadableResultManifest
    {
        public LoadableResultManifest(string comparisonName, LoadableResultSource leftSource, LoadableResultSource rightSource)
        {
            // An empty name is refused just like null; both sources must be non-null before the
            // manifest is built from their fields.
            if (String.IsNullOrEmpty(comparisonName))
            {
                throw new ArgumentNullException("comparisonName");
            }

            if (leftSource == null)
            {
                throw new ArgumentNullException("leftSource");
            }

            if (rightSource == null)
            {
                throw new ArgumentNullException("rightSource");
            }

            this.LeftSource = leftSource;
            this.RightSource = rightSource;
            ComparisonManifest = new ComparisonManifest(comparisonName, 
                leftSource.ProviderUniqueId, leftSource.ProviderCreationParameters,
                rightSource.ProviderUniqueId, rightSource.ProviderCreationParameters);
        }

        public ComparisonManifest ComparisonManifest { get; private set; }
        public LoadableResultSource LeftSource { get; private set; }
        public LoadableResultSource RightSource { get; private set; }
    }
}
