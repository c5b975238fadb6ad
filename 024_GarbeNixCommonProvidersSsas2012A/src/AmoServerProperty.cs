namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas;

    /// <summary>
    /// Reads the carbon object from the supplied original object
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoServerProperty : AmoExtractBase
    {
        /// <summary>
        /// Converts the value of the original object to the carbonObject
        /// </summary>
        /// <param name="originalObject">original object</param>
        /// <param name="carbonObject">carbon object</param>
        /// <param name="filterProvider">filter configuration for the operation</param>
        /// <param name="reporter">progress reporter</param>
        /// <param name="referenceResolver">link resolver</param>
        /// <param name="itemIndex">Index of Item Being Processed</param>
        /// <param name="itemsCount">Total Items that need to be processed</param>
        /// <returns>carbon object</returns>
        public static ICarbonObject Read(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Validate the Inputs
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // Log the object type string
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "ServerProperty"));
            #region Read Objects

            Extract(() => ReadCategory(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDefaultValue(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDisplayFlag(originalObject, carbonObject, filterProvider));
            Extract(() => ReadFolderName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPendingValue(originalObject, carbonObject, filterProvider));
            Extract(() => ReadPropertyName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRequiresRestart(originalObject, carbonObject, filterProvider));
            Extract(() => ReadType(originalObject, carbonObject, filterProvider));
            Extract(() => ReadUnits(originalObject, carbonObject, filterProvider));
            Extract(() => ReadValue(originalObject, carbonObject, filterProvider));
            #endregion

            // Log the object type string
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        #region Read Object Members
        private static void ReadCategory(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Microsoft.AnalysisServices.ServerPropertyCategory>(carbonObject, "Category", () => originalObject.Category, filterProvider);
        }
        private static void ReadDefaultValue(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "DefaultValue", () => originalObject.DefaultValue, filterProvider);
        }
        private static void ReadDisplayFlag(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "DisplayFlag", () => originalObject.DisplayFlag, filterProvider);
        }
        private static void ReadFolderName(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "FolderName", () => originalObject.FolderName, filterProvider);
        }
        private static void ReadName(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        private static void ReadPendingValue(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "PendingValue", () => originalObject.PendingValue, filterProvider);
        }
        private static void ReadPropertyName(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "PropertyName", () => originalObject.PropertyName, filterProvider);
        }
        private static void ReadRequiresRestart(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(carbonObject, "RequiresRestart", () => originalObject.RequiresRestart, filterProvider);
        }
        private static void ReadType(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Type", () => originalObject.Type, filterProvider);
        }
        private static void ReadUnits(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Units", () => originalObject.Units, filterProvider);
        }
        private static void ReadValue(Microsoft.AnalysisServices.ServerProperty originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "Value", () => originalObject.Value, filterProvider);
        }
        #endregion
        #region Read Dynamic Nodes

        /// <summary>
        /// Discovers dynamic nodes to be added as children
        /// </summary>
        /// <param name="originalObject">Original Object</param>
        /// <param name="parent">Parent Node</param>
        /// <param name="excludedTypeNames">Types to exclude when discovering nodes</param>
        /// <returns>enumerable dynamic nodes</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.ServerProperty originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            #region  Dynamic Members

            var isDynamic = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : {1}", parent.ObjectName, "ServerProperty"));
            #region Read Objects

            if (!isDynamic)
            {
                return nodes;
            }
            #endregion

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
            #endregion

        }
        #endregion
    }
}
