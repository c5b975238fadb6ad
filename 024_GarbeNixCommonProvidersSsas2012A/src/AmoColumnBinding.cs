namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Providers.Ssas;

    #endregion

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoColumnBinding : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.ColumnBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ColumnBinding", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadColumnID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTableID(originalObject, carbonObject, filterProvider));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadColumnID(Microsoft.AnalysisServices.ColumnBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "ColumnID", () => originalObject.ColumnID,
                filterProvider);
        }

        private static void ReadTableID(Microsoft.AnalysisServices.ColumnBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(carbonObject, "TableID", () => originalObject.TableID,
                filterProvider);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.ColumnBinding originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            Boolean shouldContinue = true;
            var dynamicNodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ColumnBinding", parent.ObjectName));
            if (!shouldContinue)
            {
                return dynamicNodes;
            }

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return dynamicNodes;
        }
    }
}
