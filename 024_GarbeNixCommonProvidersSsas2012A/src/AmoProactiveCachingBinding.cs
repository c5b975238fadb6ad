namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	#region Using Directives

	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;

	#endregion

	/// <summary>
	/// Manages extraction of a proactive caching binding object.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoProactiveCachingBinding : AmoExtractBase
	{
		#region Methods

		/// <summary>
		/// Reads the specified proactive caching binding extract settings.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">Current item index during item reading.</param>
		/// <param name="itemsCount">The number of items for item reading.</param>
		/// <returns>
		/// A carbon object instance loaded from the source proactive caching binding object.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">carbonObject</exception>
		public static ICarbonObject Read(ProactiveCachingBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ProactiveCachingBinding", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		#endregion Methods

		#region Dynamic Methods

		/// <summary>
		/// Reads the dynamic properties of the specified proactive caching binding.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The dynamic parent node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>
		/// An enumeration of the dynamic proactive caching binding child nodes.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ProactiveCachingBinding originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool shouldAnalyze = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ProactiveCachingBinding", parent.ObjectName));
			if (!shouldAnalyze)
				return nodes;

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		#endregion
	}
}
