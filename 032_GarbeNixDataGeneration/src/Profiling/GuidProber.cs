/*
 * Handles Guid columns without gathering any statistics. The prober is its own emitter: it accepts
 * every value, adds no XML attributes beyond the base count fields, and generates a fresh random
 * Guid per call. The base ProberEmitter still applies the null rate recorded in its counts once
 * CreateTypedEmitter has run.
 */
using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class GuidProber : ProberEmitter<Guid>
    {
        public const String ProberName = "Globally Unique ID (Guid)";

        public GuidProber() 
            : base(UniqueTypeId, ProberName)
        {
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("68E86E26-BC0C-44D9-9749-2AFED7E471FD"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Guid); }
        }

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new GuidProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        protected override bool Probe(Guid value)
        {
            // Only the counting done by the base class matters here; the value itself is not
            // inspected.
            return true;
        }

        protected override void ApplyAttributeValues(System.Xml.Linq.XElement element)
        {
        }

        protected override void CollectAttributeValues(System.Xml.Linq.XElement element)
        {
        }

        public override Guid Generate()
        {
            return Guid.NewGuid();
        }
    }
}
