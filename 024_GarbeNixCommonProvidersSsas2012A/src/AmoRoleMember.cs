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
    /// Defines extraction components from "AMO.RoleMember" type.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRoleMember : AmoExtractBase
    {
        #region Methods

        /// <summary>
        /// Extracts <see cref="RoleMember"/> from original object into <see cref="ICarbonObject"/>. 
        /// All the Read methods accept optional <see cref="IFilterProvider"/>, <see cref="IProgressReporter"/> and initialized <see cref="IReferenceResolver"/> 
        /// for the location of original source object in the schema tree.
        /// </summary>
        public static ICarbonObject Read(
            RoleMember originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RoleMember",
                                                                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // read common properties
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadSid(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            // return created object
            return carbonObject;
        }

        /// <summary>
        /// Reads property Name on server itself
        /// </summary>
        private static void ReadName(RoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Reads property Sid on server itself
        /// </summary>
        private static void ReadSid(RoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "Sid", () => originalObject.Sid, filterProvider);
        }

        /// <summary>
        /// Reads dynamic child nodes specified db, (server is specified with object itself)
        /// </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RoleMember originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            // This can be set to a type specific predicate if need arises...
            Boolean process = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RoleMember", parent.ObjectName));

            if (!process)
                return nodes;

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        #endregion
    }
}
