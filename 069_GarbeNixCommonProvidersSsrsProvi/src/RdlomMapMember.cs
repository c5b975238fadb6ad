/*
 * Copies a MapMember from the report object model onto a carbon node through three calls. The
 * nested MapMember, its Group and its SortExpressions list each go to a reader of their own, and
 * the nested member is handled by this same Read, so a chain of child members is walked
 * recursively. Start and finish are logged around the three calls, and the node passed in is
 * returned.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using System.Globalization;

using Microsoft.ReportingServices.RdlObjectModel;
using log4net;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Providers.SsrsProviderShell;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
	[global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class RdlomMapMember : RdlomExtractBase
	{
        public static ICarbonObject Read(MapMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : MapMember", (carbonObject.Parent == null) ? String.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            // Passing Read itself as the reader makes the recursion, which goes as deep as the
            // chain of ChildMapMember values.
            CreateObject<MapMember>(carbonObject, "ChildMapMember", delegate { return originalObject.ChildMapMember; }, Read, filterProvider, reporter, referenceResolver);
            CreateObject<Group>(carbonObject, "Group", delegate { return originalObject.Group; }, RdlomGroup.Read, filterProvider, reporter, referenceResolver);
            CreateObject<IList<SortExpression>>(carbonObject, "SortExpressions", delegate { return originalObject.SortExpressions; }, RdlomIList_OfSortExpression.Read, filterProvider, reporter, referenceResolver);

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
		}
	}
}
