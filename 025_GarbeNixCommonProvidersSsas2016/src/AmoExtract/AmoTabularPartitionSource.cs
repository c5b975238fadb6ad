using System;
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	/// <summary>
	/// Extracts a <see cref="Microsoft.AnalysisServices.Tabular.PartitionSource" /> abstract type.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularPartitionSource : AmoExtractBase
	{
		private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Tabular.PartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel)
		{
		    var calculatedPartitionSource = originalObject as Microsoft.AnalysisServices.Tabular.CalculatedPartitionSource;
		    if (calculatedPartitionSource != null)
		    {
		        AmoTabularCalculatedPartitionSource.Read(calculatedPartitionSource, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
		        cancel = true;
		        return;    
		    }
		    
		    var queryPartitionSource = originalObject as Microsoft.AnalysisServices.Tabular.QueryPartitionSource;
		    if (queryPartitionSource != null)
		    {
		        AmoTabularQueryPartitionSource.Read(queryPartitionSource, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
		        cancel = true;
		        return;    
		    }
		}
		/// <summary>
		/// Read method for the <see cref="Microsoft.AnalysisServices.Tabular.PartitionSource" /> abstract type.
		/// </summary>
		/// <param name="originalObject">The PartitionSource object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The progress reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">The item index.</param>
		/// <param name="itemsCount">The number of items.</param>
		/// <returns>The populated carbon object.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.PartitionSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPartitionSource", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			bool cancel = false;
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);

			if (cancel)
			{
				Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

				return carbonObject;
			}

			Extract(() => ReadPartition(originalObject, carbonObject, referenceResolver));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

			return carbonObject;
		}

		#region All ReadMethods
		/// <summary>
		/// Major control cell for Partition element.
		/// </summary>
		/// <param name="originalObject">The PartitionSource object.</param>
		/// <param name="carbonObject">The carbon object to populate.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadPartition(Microsoft.AnalysisServices.Tabular.PartitionSource originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference(() => originalObject.Partition, "Partition", "Direct", carbonObject, referenceResolver);
		}

		#endregion

		/// <summary>
		/// Dynamic read method for the <see cref="Microsoft.AnalysisServices.Tabular.PartitionSource" /> abstract type.
		/// </summary>
		/// <param name="originalObject">The PartitionSource object.</param>
		/// <param name="parent">The parent dynamic node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>The dynamic child nodes.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.PartitionSource originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
		    const bool isProperty = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPartitionSource", parent.ObjectName));

			if (!isProperty)
			{
				return nodes;
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

	}

}
