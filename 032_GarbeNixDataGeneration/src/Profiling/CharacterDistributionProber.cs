/*
 * Profiles Char columns as numbers: the base prober receives each character implicitly widened to
 * its code. The emitter turns Gaussian samples back into characters by truncating to UInt16 and
 * casting to Char. Factory exposes the prober with a fixed type id, a display name and Char as its
 * data type.
 */
using System;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class CharacterDistributionProber : NumericDistributionProber<Char>
    {
        public const String ProberName = "Numeric Distribution (Character)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new CharacterDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("93F55202-D3F5-4C97-831E-BC604ECD7ED3"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Char); }
        }

        public CharacterDistributionProber() 
            : base(c => c, UniqueTypeId, ProberName)
        {
        }
        
        public override IEmitter<Char> CreateTypedEmitter()
        {
            return new GaussianEmitter<Char>(this, x => (Char)((UInt16) x));
        }
    }
}
