using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// Reads AmoDismissedValidationResultCollection from originalObject into carbonObject.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]

    public class AmoDismissedValidationResultCollection : AmoExtractBase
    {
        /// <summary>
        /// Extracts AmoDismissedValidationResultCollection from originalObject into carbonObject.
        /// </summary>
        /// <param name="originalObject">Original Object to be inspected.</param>
        /// <param name="carbonObject">CarbonObject to have properties added.</param>
        /// <param name="filterProvider">FilterProvider used to screen properties and sub objects from operation.</param>
        /// <param name="reporter">Progress Reporter for traking progress of a particular extract process.</param>
        /// <param name="referenceResolver">ReferenceResolver for code binding.</param>
        /// <param name="itemIndex">current item index for iterative progress.</param>
        /// <param name="itemsCount">total item count for iterative progress.</param>
        /// <returns>The inspected carbonObject.</returns>
        public static ICarbonObject Read(DismissedValidationResultCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DismissedValidationResultCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }

        private static void ReadCount(DismissedValidationResultCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        #region Dynamic Binding
        /// <summary>
        /// Produces DynamicCarbonObjectNodes based off children of original object.
        /// </summary>
        /// <param name="originalObject">Original Object to be inspected.</param>
        /// <param name="parent">Parent DynamicCarbonObjectNode.</param>
        /// <param name="excludedTypeNames">TypeNames not to be included.</param>
        /// <returns>Enumerable child dynamic carbon object nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DismissedValidationResultCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            Boolean recurse = true;
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DismissedValidationResultCollection", parent.ObjectName));
            if (!recurse)
            {
                return nodes;
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        #endregion
    }
}
