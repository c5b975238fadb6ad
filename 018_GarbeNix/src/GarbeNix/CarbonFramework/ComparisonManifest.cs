using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a wrapper not only for a standard comparison group but for monitoring more specific
    /// pieces of manifest information.
    /// </summary>
    public class ComparisonManifest : IXElementSerializable
    {
        private string _comparisonName;
        private IOptionGroup _leftOptions;
        private IOptionGroup _rightOptions;

        public ComparisonManifest()
        {
        }

        /// <param name="comparisonName">The name of the comparison.</param>
        /// <param name="leftUniqueId">The unique ID of the left options provider.</param>
        /// <param name="rightUniqueId">The unique ID of the right options provider.</param>
        /// <exception cref="ArgumentNullException"><paramref name="leftOptions"/> is a null valid reference (Nothing in Visual Basic).</exception>
        /// <exception cref="ArgumentNullException"><paramref name="rightOptions"/> is a null valid reference (Nothing in Visual Basic).</exception>
        public ComparisonManifest(string comparisonName, Guid leftUniqueId, IOptionGroup leftOptions, Guid rightUniqueId, IOptionGroup rightOptions)
        {
            if (leftOptions == null)
            {
                throw new ArgumentNullException("leftOptions");
            }

            if (rightOptions == null)
            {
                throw new ArgumentNullException("rightOptions");
            }

            // A null or empty name is rejected with ArgumentNullException, not ArgumentException.
            if (String.IsNullOrEmpty(comparisonName))
            {
                throw new ArgumentNullException("comparisonName");
            }

            RightOptions = rightOptions;
            RightUniqueId = rightUniqueId;
            LeftOptions = leftOptions;
            LeftUniqueId = leftUniqueId;
            ComparisonName = comparisonName;
            // Defaults to true for new manifests; FromXElement keeps the prior value when the
            // attribute is absent.
            IgnoreLineEndings = true;
        }

        public string ComparisonName
        {
            get
            {
                return _comparisonName;
            }

            private set
            {
                _comparisonName = value;
            }
        }

        public bool IgnoreCase { get; set; }

        public bool IgnoreLineEndings { get; set; }

        public IOptionGroup LeftOptions
        {
            get
            {
                return _leftOptions;
            }

            private set
            {
                _leftOptions = value;
            }
        }

        public Guid LeftUniqueId { get; private set; }

        public IOptionGroup RightOptions
        {
            get
            {
                return _rightOptions;
            }

            private set
            {
                _rightOptions = value;
            }
        }

        public Guid RightUniqueId { get; private set; }

        public bool TrimSpaces { get; set; }

        /// <exception cref="ArgumentNullException"><paramref name="element"/> is a null valid reference (Nothing in Visual Basic).</exception>
        /// <exception cref="InvalidDataException">Could not find the 'name' attribute.</exception>
        /// <exception cref="InvalidDataException">Could not find the 'leftUniqueId' attribute.</exception>
        /// <exception cref="InvalidDataException">No carbon framework provider could be found that matched the left hand side.</exception>
        /// <exception cref="InvalidDataException">Could not find the 'LeftOptions' element.</exception>
        /// <exception cref="InvalidDataException">'LeftOptions' element did not contain any data.</exception>
        /// <exception cref="InvalidDataException">Could not find the 'rightUniqueId' attribute.</exception>
        /// <exception cref="InvalidDataException">No carbon framework provider could be found that matched the right hand side.</exception>
        /// <exception cref="InvalidDataException">Could not find the 'RightOptions' element.</exception>
        /// <exception cref="InvalidDataException">'RightOptions' element did not contain any data.</exception>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "RightOptions", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "rightUniqueId", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "leftUniqueId", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "LeftOptions", Justification = "Is correct.")]
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Providers must be loaded before FindById can resolve the unique IDs below.
            CarbonProviderSetManager.Initialize();

            bool result = element.StoreChildAttribute("name", x => ComparisonName = x);
            if (result == false)
            {
                throw new InvalidDataException("Could not find the 'name' attribute.");
            }

            result = element.ParseChildAttribute("leftUniqueId", XAttributeParsers.Guid(x => LeftUniqueId = x));
            if (result == false)
            {
                throw new InvalidDataException("Could not find the 'leftUniqueId' attribute.");
            }

            ICarbonProviderEntry entry = CarbonProviderSetManager.FindById(LeftUniqueId);
            if (entry == null)
            {
                throw new InvalidDataException("No carbon framework provider could be found that matched the left hand side.");
            }

            XElement leftOptions = element.Elements("LeftOptions").FirstOrDefault();
            if (leftOptions == null)
            {
                throw new InvalidDataException("Could not find the 'LeftOptions' element.");
            }

            // The options instance comes from the provider entry and is then filled from the first
            // child element of LeftOptions.
            LeftOptions = entry.ExpectedCreationParameters;

            // Only the first child element is read; any further children are ignored.
            if (leftOptions.Elements().FirstOrDefault() == null)
            {
                throw new InvalidDataException("'LeftOptions' element did not contain any data.");
            }

            LeftOptions.FromXElement(leftOptions.Elements().FirstOrDefault());

            result = element.ParseChildAttribute("rightUniqueId", XAttributeParsers.Guid(x => RightUniqueId = x));
            if (result == false)
            {
                throw new InvalidDataException("Could not find the 'rightUniqueId' attribute.");
            }

            entry = CarbonProviderSetManager.FindById(RightUniqueId);
            if (entry == null)
            {
                throw new InvalidDataException("No carbon framework provider could be found that matched the right hand side.");
            }

            XElement rightOptions = element.Elements("RightOptions").FirstOrDefault();
            if (rightOptions == null)
            {
                throw new InvalidDataException("Could not find the 'RightOptions' element.");
            }

            RightOptions = entry.ExpectedCreationParameters;

            if (rightOptions.Elements().FirstOrDefault() == null)
            {
                throw new InvalidDataException("'RightOptions' element did not contain any data.");
            }

            RightOptions.FromXElement(rightOptions.Elements().FirstOrDefault());

            // These attributes are optional; when absent the flags keep their current values,
            // which are false except IgnoreLineEndings after the full constructor.
            element.ParseChildAttribute("ignoreCase", XAttributeParsers.Boolean(x => IgnoreCase = x));
            element.ParseChildAttribute("ignoreLineEndings", XAttributeParsers.Boolean(x => IgnoreLineEndings = x));
            element.ParseChildAttribute("trimSpaces", XAttributeParsers.Boolean(x => TrimSpaces = x));
        }

        public XElement ToXElement()
        {
            // Each options group is nested inside its own wrapper element, matching what
            // FromXElement reads back.
            return new XElement("Manifest",
                                XAttributeProducers.ToXAttribute(LeftUniqueId, "leftUniqueId"),
                                new XElement("LeftOptions", LeftOptions.ToXElement()),
                                XAttributeProducers.ToXAttribute(RightUniqueId, "rightUniqueId"),
                                new XElement("RightOptions", RightOptions.ToXElement()),
                                XAttributeProducers.ToXAttribute(ComparisonName, "name"),
                                XAttributeProducers.ToXAttribute(IgnoreCase, "ignoreCase"),
                                XAttributeProducers.ToXAttribute(IgnoreLineEndings, "ignoreLineEndings"),
                                XAttributeProducers.ToXAttribute(TrimSpaces, "trimSpaces"));
        }
    }
}
