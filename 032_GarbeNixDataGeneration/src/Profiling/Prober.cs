/*
 * Base for typed probers. It counts non-null and null values, leaves per-value statistics to Probe
 * in subclasses, and serializes the counts with subclass attributes into a Prober XML element.
 * ProbeTypedValue raises Count before Probe, so subclasses see a count that includes the current
 * value. CreateEmitter exposes the typed emitter through the non-generic interface.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;

namespace GarbeNix.DataGeneration.Profiling
{
    public abstract class Prober<T> : IProber<T>
    {
        private readonly String _name;
        private readonly Guid _proberTypeId;

        [SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "Is constant.")]
        public const String UniqueTypeIdAttributeName = "uniqueTypeId";
        private const String CountAttributeName = "count";
        private const String NullCountAttributeName = "nullCount";

        public abstract IEmitter<T> CreateTypedEmitter();
        protected abstract bool Probe(T value);

        protected abstract void ApplyAttributeValues(XElement element);
        protected abstract void CollectAttributeValues(XElement element);


        protected Prober(Guid uniqueId, String name)
        {
            // Names that are null, empty or only whitespace are rejected.
            if (String.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }
            _proberTypeId = uniqueId;
            _name = name;
        }

        public bool ProbeTypedValue(T value)
        {
            // Incremented before Probe so subclass statistics can divide by Count and detect the
            // first value by Count == 1.
            Count++;
            return Probe(value);
        }

        public IEmitter CreateEmitter()
        {
            return CreateTypedEmitter();
        }

        /// <summary>
        /// A null value only increments NullCount; Probe is never called for it.
        /// </summary>
        public void ProbeNullValue()
        {
            NullCount++;
        }

        protected virtual void ProbeNull()
        {
        }

        public Int32 Count { get; private set; }
        public Int32 NullCount { get; private set; }

        public Guid ProberTypeId
        {
            get { return _proberTypeId; }
        }

        public String Name
        {
            get { return _name; }
        }

        public Type CompatibleType
        {
            get { return typeof(T); }
        }

        public XElement ToXElement()
        {
            // The type id, count and null count are written first. ApplyAttributeValues then adds
            // the subclass's own attributes to the same element.
            var root = new XElement("Prober",
                                    ProberTypeId.ToXAttribute(UniqueTypeIdAttributeName),
                                    Count.ToXAttribute(CountAttributeName),
                                    NullCount.ToXAttribute(NullCountAttributeName));

            ApplyAttributeValues(root);
            return root;
        }

        public void FromXElement(XElement element)
        {
            // Reads the count and null count back, then lets the subclass restore its own state.
            // The type id attribute is not read here.
            element.ParseChildAttribute(CountAttributeName, XAttributeParsers.Int32(x => Count = x));
            element.ParseChildAttribute(NullCountAttributeName, XAttributeParsers.Int32(x => NullCount = x));
            CollectAttributeValues(element);
        }
    }
}
