using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using Microsoft.AnalysisServices.Tabular;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularTablePermissionCollection : AmoExtractBase
    {
        public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, ICarbonObject carbonObject,
                                         IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTablePermissionCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadCount(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Int32>(carbonObject,"Count",delegate { return originalObject.Count; },filterProvider);
        }

        private static void ReadIsReadOnly(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<System.Boolean>(carbonObject,"IsReadOnly",delegate { return originalObject.IsReadOnly; },filterProvider);
        }

        private static void ReadItem(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<Microsoft.AnalysisServices.Tabular.TablePermission>(originalObject, carbonObject, AmoTabularTablePermission.Read, item => item.Name, filterProvider, reporter, referenceResolver);
        }

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTablePermissionCollection", parent.ObjectName));

            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseItem(Microsoft.AnalysisServices.Tabular.TablePermissionCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<Microsoft.AnalysisServices.Tabular.TablePermission>(originalObject, parent, nodes, item => item.Name, excludedTypeNames, AmoTabularTablePermission.ReadDynamicNodes);
        }
    }
}
