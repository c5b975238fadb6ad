namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoProactiveCachingInheritedBinding : AmoExtractBase
    {
        /// <summary>
        /// Extracts and converts a AMO ProactiveCachingInheritedBinding to a carbonobject
        /// </summary>
        /// <param name="originalObject">Original object</param>
        /// <param name="carbonObject">Carbon object</param>
        /// <param name="filterProvider">Filter provider</param>
        /// <param name="reporter">Reporter</param>
        /// <param name="referenceResolver">Reference Resolver</param>
        /// <param name="itemIndex">Item index</param>
        /// <param name="itemsCount">Item count</param>
        /// <returns>The extracted and converted carbonobject</returns>
        public static ICarbonObject Read(ProactiveCachingInheritedBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ProactiveCachingInheritedBinding", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => { ReadNotificationTechnique(originalObject, carbonObject, filterProvider); });

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadNotificationTechnique(ProactiveCachingInheritedBinding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "NotificationTechnique", () => originalObject.NotificationTechnique, filterProvider);
        }

        /// <summary>
        /// Reads all the children via reflection
        /// </summary>
        /// <param name="originalObject">The original object</param>
        /// <param name="parent">The parent object</param>
        /// <param name="excludedTypeNames">A list of excluded types to ignore</param>
        /// <returns>A list of children</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ProactiveCachingInheritedBinding originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ProactiveCachingInheritedBinding", parent.ObjectName));

            Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }
    }
}
