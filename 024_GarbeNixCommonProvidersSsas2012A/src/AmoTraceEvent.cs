using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Defines extraction components from "AMO.TraceEvent" type.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTraceEvent : AmoExtractBase
    {
        #region Methods

        /// <summary>
        /// Extracts <see cref="TraceEvent"/> from original object into <see cref="ICarbonObject"/>. 
        /// All the Read methods accept optional <see cref="IFilterProvider"/>, <see cref="IProgressReporter"/> and initialized <see cref="IReferenceResolver"/> 
        /// for the location of original source object in the schema tree.
        /// </summary>
        public static ICarbonObject Read(
            TraceEvent originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceEvent",
                                                                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // read common properties
            Extract(() => ReadColumns(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadEventID(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            // return created object
            return carbonObject;
        }

        /// <summary>
        /// Reads property Columns on server itself
        /// </summary>
        private static void ReadColumns(TraceEvent originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // read sub-object properties
            CreateObject<TraceColumnCollection>(carbonObject, "Columns", () => originalObject.Columns, AmoTraceColumnCollection.Read, filterProvider, reporter, referenceResolver);
        }

        /// <summary>
        /// Reads property EventID on server itself
        /// </summary>
        private static void ReadEventID(TraceEvent originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<TraceEventClass>(carbonObject, "EventID", () => originalObject.EventID, filterProvider);
        }

        /// <summary>
        /// Reads dynamic child nodes specified db, (server is specified with object itself)
        /// </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TraceEvent originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            // This can be set to a type specific predicate if need arises...
            Boolean process = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceEvent", parent.ObjectName));

            if (!process)
                return nodes;

            // read children if child type has dynamic nodes
            Extract(() => BrowseColumns(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseColumns(TraceEvent originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Columns", () => originalObject.Columns, excludedTypeNames, AmoTraceColumnCollection.ReadDynamicNodes);
        }

        #endregion
    }
}
