/*
 * Copies the IsStarted flag of an AMO SessionTrace onto a carbon object and logs the start and end
 * of that work. The flag is read through the inherited Extract helper. Browsing for dynamic
 * children of a SessionTrace yields nothing.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	/*
	 * Utility Class for Reading Metadata from SessionTrace using AMO
	 */
	
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoSessionTrace : AmoExtractBase
	    {
		#region Read

		public static ICarbonObject Read(SessionTrace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// The check must come before logging, because the log line reads carbonObject's name;
			// originalObject is not checked here.
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			// A missing parent logs as an empty prefix, e.g. ".Trace1". Both objects must
			// implement ICarbonObjectNameTree, or the cast throws InvalidCastException.
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : SessionTrace",
				carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			Extract(() => ReadIsStarted(originalObject, carbonObject, filterProvider));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}",
				((ICarbonObjectNameTree)carbonObject).ObjectName));

			return carbonObject;
		}

		private static void ReadIsStarted(SessionTrace originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			// The getter is passed as a lambda, so originalObject.IsStarted is read inside
			// CreateProperty rather than here.
			ProviderExtractBase.CreateProperty<bool>(carbonObject, "IsStarted", () => originalObject.IsStarted, filterProvider);
		}

		#endregion

		#region Dynamic Nodes

		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(SessionTrace originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			// No child kinds are added, so every call returns an empty list; parent must not be
			// null because both log lines read its name.
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : SessionTrace", parent.ObjectName));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}

		#endregion
	}
}
