/*
 * Adds status messages around the extraction that Read performs for a database: before extraction
 * it logs the database name and wraps the reporter in a proxy built on that message node, and
 * afterwards it logs completion.
 */
using System;
using System.Globalization;
using GarbeNix.Common.Providers.Ssas.Properties;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	public partial class AmoDatabase
	{
		/// <summary>
		/// This hook never sets cancel, so Read always goes on to extract every member.
		/// </summary>
		static partial void PreProcessCarbonObject(ref Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref Boolean cancel)
		{
			ActivityMessageNode messageNode = reporter.RootMessageNode.Add(
				string.Format(
					CultureInfo.CurrentCulture,
					Resources.AmoDatabase_Reading_database___0_____,
					originalObject.Name),
				StatusMessageType.Information);
			// Because reporter is passed by ref, Read hands this proxy to all later Read calls and
			// to PostProcessCarbonObject.
			reporter = new ProgressReporterProxy(reporter, messageNode);
		}

		static partial void PostProcessCarbonObject(ref Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			// The reporter here is the proxy created in PreProcessCarbonObject.
			reporter.RootMessageNode.Add(Resources.AmoDatabase_Complete_, StatusMessageType.Success);
		}
	}
}
