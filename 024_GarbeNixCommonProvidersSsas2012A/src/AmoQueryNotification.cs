namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoQueryNotification : AmoExtractBase {

        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.AnalysisServices.QueryNotification originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
            if (carbonObject == null) {
                throw new System.ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : QueryNotification", carbonObject.Parent == null ? string.Empty : ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject.Parent)).ObjectName, ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject)).ObjectName));

            AmoExtractBase.Extract(() => ReadQuery(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((GarbeNix.CarbonFramework.ICarbonObjectNameTree)(carbonObject)).ObjectName));
            return carbonObject;
        }



        private static void ReadQuery(Microsoft.AnalysisServices.QueryNotification originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider) {
            #pragma warning disable CS0219
            var thisObject = originalObject;
            #pragma warning restore CS0219
                CreateProperty<System.String>(carbonObject, "Query", () => thisObject.Query, filterProvider);

            }
        #region Dynamic Methods

        public static System.Collections.Generic.IEnumerable<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.QueryNotification originalObject, GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent, System.Collections.Generic.ISet<string> excludedTypeNames) {
            #pragma warning disable CS0219
            var deep = true;
            #pragma warning restore CS0219
            System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes = new System.Collections.Generic.List<GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : QueryNotification", parent.ObjectName));
            if (!deep) {
                return nodes;
            }
            Logger.Info(string.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        #endregion
    }
}
