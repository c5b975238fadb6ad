namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoGroup : AmoExtractBase {

        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.Group originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if (carbonObject == null) {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Group", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject)).ObjectName));

            AmoExtractBase.Extract(() => ReadMembers(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            AmoExtractBase.Extract(() => ReadName(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject)).ObjectName));
            return carbonObject;
        }



        private static void ReadMembers(Microsoft.AnalysisServices.Group originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver) {
            #pragma warning disable CS0219
            var thisObject = originalObject;
            #pragma warning restore CS0219
                CreateObject<System.Collections.Specialized.StringCollection>(carbonObject, "Members", () => thisObject.Members, AmoStringCollection.Read, filterProvider, reporter, referenceResolver);
        }

        private static void ReadName(Microsoft.AnalysisServices.Group originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider) {
            #pragma warning disable CS0219
            var thisObject = originalObject;
            #pragma warning restore CS0219
                CreateProperty<System.String>(carbonObject, "Name", () => thisObject.Name, filterProvider);

            }
        #region Dynamic Methods

        public static System.Collections.Generic.IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Group originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames) {
            #pragma warning disable CS0219
            var deep = true;
            #pragma warning restore CS0219
            System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Group", parent.ObjectName));
            if (!deep) {
                return nodes;
            }
            AmoExtractBase.Extract(() => BrowseMembers(originalObject, parent, excludedTypeNames, nodes));
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        private static void BrowseMembers(Microsoft.AnalysisServices.Group originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames, System.Collections.Generic.IList<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes) {

            #pragma warning disable CS0219
            var thisObject = originalObject;
            #pragma warning restore CS0219
            AddDynamicNode<System.Collections.Specialized.StringCollection>(parent, nodes, "Members", () => thisObject.Members, excludedTypeNames, AmoStringCollection.ReadDynamicNodes);

        }
        #endregion
    }
}
