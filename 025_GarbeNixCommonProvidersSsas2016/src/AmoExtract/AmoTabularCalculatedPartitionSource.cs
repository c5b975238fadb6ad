#pragma warning disable 1591

using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.AnalysisServices;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using XmlTextReader = System.Xml.XmlTextReader;
using GarbeNix.Common.Providers.Ssas2016;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularCalculatedPartitionSource: AmoExtractBase
    {
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Int32 itemIndex, Int32 itemsCount)
        {
            #region Precondition Checks

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            #endregion //Precondition Checks
            
            Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularCalculatedPartitionSource", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			
            Extract(()=> ReadExpression(originalObject, carbonObject, filterProvider));

	        Extract(()=> ReadPartition(originalObject, carbonObject, referenceResolver));

			Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
        }

		private static void ReadExpression(Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource originalObject,ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
		    #region CodeGen
			CreateProperty(carbonObject, "Expression", () => originalObject.Expression, filterProvider);
		    #endregion
		}

		private static void ReadPartition(Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource originalObject,ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
		    #region CodeGen
			CreateDeferredReference(() => originalObject.Partition, "Partition", "Direct", carbonObject, referenceResolver);
		    #endregion
		}

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool dynamicEnabled = true;
            var dynamicObjects = new List<DynamicCarbonObjectNode>();
            var logger = Logger; //Performance
            logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularCalculatedPartitionSource", parent.ObjectName));
            
            if (!dynamicEnabled) return dynamicObjects;

            logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return dynamicObjects;
        }
    }
}

#pragma warning restore 1591
