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
    /// Defines extraction components from "AMO.ExternalRoleMember" type.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoExternalRoleMember : AmoExtractBase
    {
        #region Methods

        /// <summary>
        /// Extracts <see cref="ExternalRoleMember"/> from original object into <see cref="ICarbonObject"/>. 
        /// All the Read methods accept optional <see cref="IFilterProvider"/>, <see cref="IProgressReporter"/> and initialized <see cref="IReferenceResolver"/> 
        /// for the location of original source object in the schema tree.
        /// </summary>
        public static ICarbonObject Read(
            ExternalRoleMember originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null) throw new ArgumentNullException("carbonObject");

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ExternalRoleMember",
                                                                carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            // read common properties
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIdentityProvider(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            // return created object
            return carbonObject;
        }

        /// <summary>
        /// Reads property ID on server itself
        /// </summary>
        private static void ReadID(ExternalRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }

        /// <summary>
        /// Reads property IdentityProvider on server itself
        /// </summary>
        private static void ReadIdentityProvider(ExternalRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "IdentityProvider", () => originalObject.IdentityProvider, filterProvider);
        }

        /// <summary>
        /// Reads property Name on server itself
        /// </summary>
        private static void ReadName(ExternalRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // read regular properties
            CreateProperty<String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }

        /// <summary>
        /// Reads dynamic child nodes specified db, (server is specified with object itself)
        /// </summary>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ExternalRoleMember originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            // This can be set to a type specific predicate if need arises...
            Boolean process = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ExternalRoleMember", parent.ObjectName));

            if (!process)
                return nodes;

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        #endregion
    }
}
