using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    ///   Class representing the top level comparison of the raw comparison data output by the Carbon Runner.
    /// </summary>
    public class ResultManifest : IXElementSerializable
    {
        private ComparisonManifest m_comparisonManifest;
        private ICarbonObjectRoot m_leftRoot;
        private string m_leftSelector;
        private ICarbonObjectRoot m_rightRoot;
        private string m_rightSelector;

        /// <summary>
        /// Initializes a new instance of the ResultManifest class.
        /// </summary>
        public ResultManifest()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ResultManifest class.
        /// </summary>
        /// <param name="comparisonManifest"> The <see cref="ComparisonManifest"/> object that describes how this diff was performed. </param>
        /// <param name="leftRoot">The <see cref="ICarbonObjectRoot"/> object that the left side of the comparison came from. </param>
        /// <param name="rightRoot">The <see cref="ICarbonObjectRoot"/> object that the right side of the comparison came from. </param>
        /// <param name="leftSelector">The selector used to query the objects that are tied to the left side of the comparison.</param>
        /// <param name="rightSelector">The selector used to query the objects that are tied to the right side of the comparison.</param>
        public ResultManifest(ComparisonManifest comparisonManifest, ICarbonObjectRoot leftRoot,
                              ICarbonObjectRoot rightRoot, string leftSelector, string rightSelector)
        {
            if (comparisonManifest == null)
            {
                throw new System.ArgumentNullException("comparisonManifest");
            }
            if (leftRoot == null)
            {
                throw new System.ArgumentNullException("leftRoot");
            }
            if (rightRoot == null)
            {
                throw new System.ArgumentNullException("rightRoot");
            }
            
            ComparisonManifest = comparisonManifest;
            LeftRoot = leftRoot;
            RightRoot = rightRoot;
            // An empty or null selector becomes "/.", so the selectors are never empty.
            // FromXElement applies the same default.
            LeftSelector = string.IsNullOrEmpty(leftSelector) ? "/." : leftSelector;
            RightSelector = string.IsNullOrEmpty(rightSelector) ? "/." : rightSelector;
        }

        public ComparisonManifest ComparisonManifest
        {
            get
            {
                return m_comparisonManifest;
            }
            private set
            {
                m_comparisonManifest = value;
            }
        }

        public ICarbonObjectRoot LeftRoot
        {
            get
            {
                return m_leftRoot;
            }
            private set
            {
                m_leftRoot = value;
            }
        }

        public string LeftSelector
        {
            get
            {
                return m_leftSelector;
            }
            private set
            {
                m_leftSelector = value;
            }
        }

        public ICarbonObjectRoot RightRoot
        {
            get
            {
                return m_rightRoot;
            }
            private set
            {
                m_rightRoot = value;
            }
        }

        public string RightSelector
        {
            get
            {
                return m_rightSelector;
            }
            private set
            {
                m_rightSelector = value;
            }
        }

        /// <summary>
        /// Initializes this instance from an <see cref="XElement"/>. 
        /// </summary>
        /// <param name="element">The <see cref="XElement"/> to serialize from.</param>
        /// <exception cref="InvalidDataException">The <paramref name="element"/> object didn't contain the expected child elements.</exception>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ComparisonManifest", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "LeftRoot", Justification = "Is correct.")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "RightRoot", Justification = "Is correct.")]
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }
            // comparison manifest
            XElement manifestElement = element.Elements("ComparisonManifest").FirstOrDefault();
            if (manifestElement == null)
            {
                throw new InvalidDataException("Could not find the 'ComparisonManifest' element.");
            }
            XElement testElement = manifestElement.Elements().FirstOrDefault();
            if (testElement == null)
            {
                throw new InvalidDataException("Could not find a child element of the 'ComparisonManifest' element.");
            }
            // A new instance is assigned before parsing. If FromXElement throws, this object is
            // left partly loaded.
            ComparisonManifest = new ComparisonManifest();
            ComparisonManifest.FromXElement(testElement);

            // left root
            XElement leftElement = element.Elements("LeftRoot").FirstOrDefault();
            if (leftElement == null)
            {
                throw new InvalidDataException("Could not find the 'LeftRoot' element.");
            }
            // A missing or empty selector attribute reloads as "/.", the same default the
            // constructor uses.
            LeftSelector = leftElement.GetChildAttributeValue("selector");
            LeftSelector = string.IsNullOrEmpty(LeftSelector) ? "/." : LeftSelector;

            // The root is stored as the only child of its wrapper element, next to the selector
            // attribute.
            XElement leftRootElement = leftElement.Elements().FirstOrDefault();
            if (leftRootElement == null)
            {
                throw new InvalidDataException("Could not find a child element of the 'LeftRoot' element.");
            }
            LeftRoot = XmlCarbonObjectPersister.FromXElement(leftRootElement);

            // right root
            XElement rightElement = element.Elements("RightRoot").FirstOrDefault();
            if (rightElement == null)
            {
                throw new InvalidDataException("Could not find the 'RightRoot' element.");
            }
            RightSelector = rightElement.GetChildAttributeValue("selector");
            RightSelector = string.IsNullOrEmpty(RightSelector) ? "/." : RightSelector;

            XElement rightRootElement = rightElement.Elements().FirstOrDefault();
            if (rightRootElement == null)
            {
                throw new InvalidDataException("Could not find a child element of the 'RightRoot' element.");
            }
            RightRoot = XmlCarbonObjectPersister.FromXElement(rightRootElement);
        }

        /// <summary>
        /// Returns this instance as an <see cref="XElement"/> object.
        /// </summary>
        /// <returns>This instance as an <see cref="XElement"/> object.</returns>
        public XElement ToXElement()
        {
            // Each part is wrapped in a named element so that FromXElement can find it by name.
            // Calling this on an instance made with the empty constructor will fail, because
            // ComparisonManifest is still null.
            return new XElement("ResultManifest",
                new XElement("ComparisonManifest", ComparisonManifest.ToXElement()),
                new XElement("LeftRoot", LeftSelector.ToXAttribute("selector"), XmlCarbonObjectPersister.ToXElement(LeftRoot)),
                new XElement("RightRoot", RightSelector.ToXAttribute("selector"), XmlCarbonObjectPersister.ToXElement(RightRoot)));
        }
    }
}
