/*
 * Pairs one generator, or none, with the number of consecutive rows StackedDataSource takes from
 * it. The pair is saved and loaded as an Element node with a rowCount attribute and, when there is
 * a generator, that generator's own XML as its first child.
 */
namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Linq;
    using System.Xml.Linq;
    using Common.Helper;
    using Common.Serialization;
    using Contracts;
    using Factories;
    using Properties;

    public class StackedDataSourceElement : IXElementSerializable
    {
        private const string ElementName = "Element";
        private const string RowCountAttributeName = "rowCount";

        /// <summary>
        /// StackedDataSource.FromXElement uses this to create empty elements, which FromXElement
        /// then fills.
        /// </summary>
        internal StackedDataSourceElement()
        {
        }

        public StackedDataSourceElement(IDataGenerator dataGenerator, int rowCount)
        {
            DataGenerator = dataGenerator;
            RowCount = rowCount;
        }

        public IDataGenerator DataGenerator { get; private set; }

        public int RowCount { get; private set; }

        public string DisplayName
        {
            get
            {
                // A null generator matches StackedDataSource, which uses its random generator for
                // such elements.
                return DataGenerator != null
                    ? DataGenerator.DisplayName
                    : Strings.StackedDataSourceElement_DisplayName_Random_Data;
            }
        }

        public XElement ToXElement()
        {
            var element = new XElement(ElementName, RowCount.ToXAttribute(RowCountAttributeName));

            // When there is no generator, no child is written, so FromXElement leaves
            // DataGenerator null and the element reloads as random data.
            if (DataGenerator != null)
            {
                element.Add(DataGenerator.ToXElement());
            }

            return element;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            element.ParseChildAttribute(RowCountAttributeName, XAttributeParsers.Int32(x => RowCount = x));

            // Only the first child is read, and the factory decides which generator type to build
            // from it.
            var dataGeneratorElement = element.Elements().FirstOrDefault();
            if (dataGeneratorElement != null)
            {
                DataGenerator = DataGeneratorFactory.DeserializeDataGenerationDataSource(dataGeneratorElement);
            }
        }
    }
}
