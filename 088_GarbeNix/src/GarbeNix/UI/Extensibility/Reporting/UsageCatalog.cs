using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Extensibility.Reporting
{
    /// <summary>
    /// Implements the protocol for registering a catalog of features or items where usage is observed.
    /// </summary>
    [System.ComponentModel.Localizable(false)]
    public abstract class UsageCatalog : IXElementSerializable
    {
        /// <summary>
        /// Starts Min at the largest double so the first ApplyRuntime call always replaces it; Max
        /// starts at 0 and grows the same way.
        /// </summary>
        protected UsageCatalog()
        {
            MinUsageSeconds = Double.MaxValue;
        }

        /// <summary>
        /// Gets the average usage in seconds. Only valid if <see cref="NumberOfExecutions"/> is greater than zero.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Avg", Justification = "Common shortening of average.")]
        public double AvgUsageSeconds { get; protected set; }

        /// <summary>
        /// Gets the maximum usage in seconds. Only valid if <see cref="NumberOfExecutions"/> is greater than zero.
        /// </summary>
        public double MaxUsageSeconds { get; protected set; }

        /// <summary>
        /// Gets the minimum usage in seconds. Only valid if <see cref="NumberOfExecutions"/> is greater than zero.
        /// </summary>
        public double MinUsageSeconds { get; protected set; }

        /// <summary>
        /// Gets the number of executions.
        /// </summary>
        public int NumberOfExecutions { get; protected set; }

        /// <summary>
        /// Retrieves the file data if any.
        /// </summary>
        /// <returns>XElement containing the run data.</returns>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "May take time to compile, property not appropriate.")]
        protected abstract XElement GetRunData();

        /// <summary>
        /// Parses the file data if any.
        /// </summary>
        /// <param name="element">Element containing the file data to be parsed.</param>
        protected abstract void ParseRunData(XElement element);

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Each attribute is applied only when present, so a missing one leaves the property at
            // its current value.
            element.ParseChildAttribute("numberOfExecutions", XAttributeParsers.Int32(i => NumberOfExecutions = i));
            element.ParseChildAttribute("minUsageSeconds", XAttributeParsers.Double(f => MinUsageSeconds = f));
            element.ParseChildAttribute("maxUsageSeconds", XAttributeParsers.Double(f => MaxUsageSeconds = f));
            element.ParseChildAttribute("avgUsageSeconds", XAttributeParsers.Double(f => AvgUsageSeconds = f));

            // Only the first child element is run data; any further children are ignored. Without
            // a child, ParseRunData is not called.
            var dataElement = element.Elements().FirstOrDefault();
            if (dataElement != null)
            {
                ParseRunData(dataElement);
            }
        }

        public void Reset()
        {
            NumberOfExecutions = 0;
            AvgUsageSeconds = MaxUsageSeconds = 0;
            // Uses Single.MaxValue while the constructor uses Double.MaxValue; either way the next
            // runtime becomes the minimum.
            MinUsageSeconds = Single.MaxValue;
        }

        public XElement ToXElement()
        {
            var element = new XElement("UsageCatalog",
            NumberOfExecutions.ToXAttribute("numberOfExecutions"),
            MinUsageSeconds.ToXAttribute("minUsageSeconds"),
            MaxUsageSeconds.ToXAttribute("maxUsageSeconds"),
            AvgUsageSeconds.ToXAttribute("avgUsageSeconds"));

            // Subclasses may return null to write the summary attributes alone.
            var dataElement = GetRunData();
            if (dataElement != null)
            {
                element.Add(dataElement);
            }

            return element;
        }

        /// <summary>
        /// Applies the runtime.
        /// </summary>
        /// <param name="runtime">The runtime.</param>
        protected void ApplyRuntime(double runtime)
        {
            // The first call after construction or Reset sets Min; with only positive runtimes Max
            // is set too.
            if (runtime < MinUsageSeconds)
            {
                MinUsageSeconds = runtime;
            }

            if (runtime > MaxUsageSeconds)
            {
                MaxUsageSeconds = runtime;
            }

            // Running mean with the count bumped in the same expression: an average of 4 over 2
            // runs plus a runtime of 7 gives (4*2+7)/3 = 5. The old count must be used in the
            // product before the increment, so keep the order.
            AvgUsageSeconds = (AvgUsageSeconds * NumberOfExecutions + runtime) / (++NumberOfExecutions);
        }
    }
}
