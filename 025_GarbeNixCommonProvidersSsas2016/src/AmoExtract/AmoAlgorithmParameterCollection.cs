using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoAlgorithmParameterCollection : AmoExtractBase
    {
        public static ICarbonObject Read(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : AlgorithmParameterCollection", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => { ReadCount(originalObject, carbonObject, filterProvider); });
            Extract(() => { ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }

        private static void ReadCount(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<int>(carbonObject, "Count", () => originalObject.Count, filterProvider);
        }

        private static void ReadItem(AlgorithmParameterCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateCollection<AlgorithmParameter>(originalObject, carbonObject, AmoAlgorithmParameter.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AlgorithmParameterCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : AlgorithmParameterCollection", parent.ObjectName));

            Extract(() => { BrowseItem(originalObject, parent, excludedTypeNames, nodes); });

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(AlgorithmParameterCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicCollectionNodes<AlgorithmParameter>(
                originalObject,
                    parent, nodes,
                    (item) => item.Name,
                    excludedTypeNames,
                AmoAlgorithmParameter.ReadDynamicNodes);

        }
    }
}
