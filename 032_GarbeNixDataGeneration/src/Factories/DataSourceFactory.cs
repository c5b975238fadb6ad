using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common;
using GarbeNix.DataGeneration.DataSources;
using GarbeNix.DataGeneration.Enums;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Factories
{
    /// <summary>
    /// A non-composable factory for <see cref="DataSourceBase"/> types.
    /// </summary>
    public static class DataSourceFactory
    {
        /// <summary>
        /// Creates an new data source based on the given type.
        /// </summary>
        /// <param name="dataSourceType">Type of the data source.</param>
        /// <returns>A new <see cref="DataSourceBase"/>.</returns>
        /// <exception cref="ArgumentOutOfRangeException">When unknown data source types are used.</exception>
        /// <exception cref="NotImplementedException">When a known data source type has not yet been implemented.</exception>
        public static DataSourceBase CreateNewDataSource(DataSourceType dataSourceType)
        {
            // Only SqlServer can be built at present; the other known types are declared but throw
            // NotImplementedException.
            switch (dataSourceType)
            {
                case DataSourceType.SqlServer:
                    return new SqlServerDataSource();
                // Intentional fall-throughs.
                case DataSourceType.FlatFile:
                case DataSourceType.Odbc:
                case DataSourceType.OleDb:
                case DataSourceType.Oracle:
                    {
                        throw new NotImplementedException(string.Format(CultureInfo.CurrentCulture, "This {0} mode has not yet been implemented.", dataSourceType));
                    }
                // Unknown and any value cast to the enum beyond the named members land here.
                default:
                    throw new ArgumentOutOfRangeException("dataSourceType");
            }
        }

        /// <summary>
        /// Deserializes the data source.
        /// </summary>
        /// <param name="dataSourceElement">The data source element.</param>
        /// <returns>null if the parse cannot be completed; otherwise, an appropriate <see cref="DataSourceBase"/> matching the element's name.</returns>
        public static DataSourceBase DeserializeDataSource(XElement dataSourceElement)
        {
            if (dataSourceElement == null)
            {
                throw new ArgumentNullException("dataSourceElement");
            }

            // Unlike DeserializeDataGenerationDataSource, a blank name throws here instead of
            // returning null.
            if (string.IsNullOrWhiteSpace(dataSourceElement.Name.LocalName))
            {
                throw new ArgumentException(Strings.DataSourceFactory_DeserializeDataSource_The_element_s_name_was_not_valid_, "dataSourceElement");
            }

            // The name is upper-cased with the invariant culture so matching ignores case and
            // gives the same result in every locale.
            var elementName = dataSourceElement.Name.LocalName.ToUpperInvariant();

            switch (elementName)
            {
                // The case label must stay all upper case to match the upper-cased element name.
                case "SQLSERVERDATASOURCE":
                    {
                        var dataSource = new SqlServerDataSource();
                        dataSource.FromXElement(dataSourceElement);
                        return dataSource;
                    }
                // All other options should be appropriately checked for and returned here with appropriate flippery.
                default:
                    // Any other element name gives null, so saved data from other source types is
                    // dropped quietly.
                    return null;
            }
        }
    }
}
