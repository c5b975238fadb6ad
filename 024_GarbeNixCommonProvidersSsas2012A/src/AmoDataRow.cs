using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Sql;
using AmoProvider = GarbeNix.Common.Providers.Ssas2012;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Generated Amo Extractor for DataRow
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataRow : AmoExtractBase
    {
        /// <summary>
        /// Method to pull in Amo  Data Row and translate to a Carbon Object
        /// </summary>
        /// <param name="originalObject">DataRow that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <param name="itemIndex">Index number of the item currnetly executing on</param>
        /// <param name="itemsCount">Total Number of Items</param>
        /// <returns>
        /// returns an ICarbonObject
        /// </returns>
        public static ICarbonObject Read( DataRow originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataRow", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadHasErrors(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRowError(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRowState(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTable(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's property hasErrors and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">DataRow that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadHasErrors( DataRow originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(carbonObject, "HasErrors", () => originalObject.HasErrors, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's property rowError and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">DataRow that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadRowError( DataRow originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(carbonObject, "RowError", () => originalObject.RowError, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's property rowState and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">DataRow that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadRowState( DataRow originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<DataRowState>(carbonObject, "RowState", () => originalObject.RowState, filterProvider);
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's property table and to translate it to a Carbon Object
        /// </summary>
        /// <param name="originalObject">DataRow that contains properties to be carbonized</param>
        /// <param name="carbonObject">encapsulating ICarbonObject that properites will be filled in</param>
        /// <param name="filterProvider">Provider to manipulate associated object</param>
        /// <param name="reporter">Currnet progress status of the execution</param>
        /// <param name="referenceResolver"> Used to track a place in a deferred reference </param>
        /// <returns>
        /// none
        /// </returns>
        private static void ReadTable( DataRow originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<DataTable>(carbonObject, "Table", () => originalObject.Table, AmoDataTable.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's dynamic children
        /// </summary>
        /// <param name="originalObject">DataRow that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <returns>
        /// returns an IEnumeerable of type DynamicCarbonObjectNode
        /// </returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( DataRow originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataRow", parent.ObjectName));

            Extract(() => BrowseTable(originalObject, parent, excludedTypeNames, nodes));
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        /// <summary>
        /// Method to pull in Amo dataRow 's property table
        /// </summary>
        /// <param name="originalObject">DataRow that contains the children to be browsed</param>
        /// <param name="parent">DynamicCarbonObjectNode that new nodes will be added to</param>
        /// <param name="excludedTypeNames">Set of type names being excluded by the messaging users filters.  Methods generated
        /// if the defaults are changed by the user will check if the type name is in the set and exclude themselves within the parent</param>
        /// <param name="nodes">DynamicCarbonObjectNode added to the parent object ICarbonObject</param>
        /// <returns>
        /// none
        /// </returns>
        private static void BrowseTable( DataRow originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<DataTable>(parent, nodes, "Table", () => originalObject.Table, excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
    }

}
