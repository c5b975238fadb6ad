/*
 * Publishes a fixed set of prober factories through MEF. The Export attribute registers the class
 * under IProberCatalog. The constructor fills Factories once, with each listed prober type's
 * static Factory, so a container that imports IProberCatalog gets these thirteen factories in this
 * order.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Profiling;

namespace GarbeNix.DataGeneration
{
    [Export(typeof(IProberCatalog))]
    internal class CoreProberCatalog : IProberCatalog
    {
        public CoreProberCatalog()
        {
            // Every Factory getter builds a new factory object. This array therefore holds one
            // instance per type, created at construction and returned by every later read of
            // Factories.
            Factories = new[]
                        {
                            BoolDistributionProber.Factory, 
                            ByteDistributionProber.Factory, 
                            ShortDistributionProber.Factory, 
                            IntegerDistributionProber.Factory, 
                            LongDistributionProber.Factory, 
                            CharacterDistributionProber.Factory,
                            DateTimeDistributionProber.Factory,
                            TimeSpanDistributionProber.Factory, 
                            FloatDistributionProber.Factory, 
                            DoubleDistributionProber.Factory, 
                            DecimalDistributionProber.Factory, 
                            GuidProber.Factory, 
                            StringProberEmitter.Factory
                        };
        }

        [SuppressMessage("Microsoft.Performance", 
                         "CA1811:AvoidUncalledPrivateCode", 
                         Justification = "False positive.")]
        public IEnumerable<IProberFactory> Factories { get; private set; }
    }
}
