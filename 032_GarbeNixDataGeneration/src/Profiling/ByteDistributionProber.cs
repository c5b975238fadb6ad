/*
 * Profiles byte values by turning each into a double for the shared numeric base, then emits
 * doubles that are mapped back to bytes. The static factory pairs a constructor delegate with the
 * fixed identifier, name and data type.
 */
using System;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class ByteDistributionProber : NumericDistributionProber<byte>
    {
        public const string ProberName = "Numeric Distribution (Byte)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new ByteDistributionProber(),
                    UniqueTypeId, ProberName, ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("41187FF3-0FE7-41F9-AA56-714DC04052BC"); }
        }

        public static Type ProberDataType
        {
            get { return typeof (byte); }
        }

        public ByteDistributionProber()
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<byte> CreateTypedEmitter()
        {
            // Convert.ToByte rounds half to even, so 126.5 gives 126 and 127.5 gives 128, and any
            // double outside 0 to 255 throws OverflowException.
            return new GaussianEmitter<byte>(this, Convert.ToByte);
        }
    }
}
