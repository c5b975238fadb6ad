namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using Microsoft.AnalysisServices;    
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoExternalRoleMemberCollection : AmoExtractBase
    {
         public static ICarbonObject Read(ExternalRoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            {
                if(carbonObject == null)
                {
                    throw new ArgumentNullException("carbonObject");
                }

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ExternalRoleMemberCollection",carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

                
                Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
                Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

             private static void ReadCount(ExternalRoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
            }

            private static void ReadItem(ExternalRoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
            {
                int ItemIndex = 0;
                CreateCollection<ExternalRoleMember>(originalObject, carbonObject, AmoExternalRoleMember.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
            }

            public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(ExternalRoleMemberCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
            {
                var nodes = new List<DynamicCarbonObjectNode>();

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ExternalRoleMemberCollection", parent.ObjectName));

                Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
                

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

                return nodes;
            }

            private static void BrowseItem(ExternalRoleMemberCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
            {
                int ItemIndex = 0;
                AddDynamicCollectionNodes<ExternalRoleMember>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoExternalRoleMember.ReadDynamicNodes);
            }
    }

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoRoleMemberCollection : AmoExtractBase
    {
         public static ICarbonObject Read(RoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            {
                if(carbonObject == null)
                {
                    throw new ArgumentNullException("carbonObject");
                }

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RoleMemberCollection",carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

                
                Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
                Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

             private static void ReadCount(RoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
            }

            private static void ReadItem(RoleMemberCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
            {
                int ItemIndex = 0;
                CreateCollection<RoleMember>(originalObject, carbonObject, AmoRoleMember.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
            }

            public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RoleMemberCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
            {
                var nodes = new List<DynamicCarbonObjectNode>();

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RoleMemberCollection", parent.ObjectName));

                Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
                

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

                return nodes;
            }

            private static void BrowseItem(RoleMemberCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
            {
                int ItemIndex = 0;
                AddDynamicCollectionNodes<RoleMember>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoRoleMember.ReadDynamicNodes);
            }
    }

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTraceEventCollection : AmoExtractBase
    {
         public static ICarbonObject Read(TraceEventCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            {
                if(carbonObject == null)
                {
                    throw new ArgumentNullException("carbonObject");
                }

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TraceEventCollection",carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

                
                Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
                Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

             private static void ReadCount(TraceEventCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);
            }

            private static void ReadItem(TraceEventCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
            {
                int ItemIndex = 0;
                CreateCollection<TraceEvent>(originalObject, carbonObject, AmoTraceEvent.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
            }

            public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TraceEventCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
            {
                var nodes = new List<DynamicCarbonObjectNode>();

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TraceEventCollection", parent.ObjectName));

                Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
                

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

                return nodes;
            }

            private static void BrowseItem(TraceEventCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
            {
                int ItemIndex = 0;
                AddDynamicCollectionNodes<TraceEvent>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoTraceEvent.ReadDynamicNodes);
            }
    }

    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTranslationCollection : AmoExtractBase
    {
         public static ICarbonObject Read(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
            {
                if(carbonObject == null)
                {
                    throw new ArgumentNullException("carbonObject");
                }

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TranslationCollection",carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

                
                Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
                Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
                Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
                Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
                Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                return carbonObject;
            }

             private static void ReadCount(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "Count", () => ((ModelComponentCollection)originalObject).Count, filterProvider);
            }

            private static void ReadIsFixedSize(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "IsFixedSize", () => ((ModelComponentCollection)originalObject).IsFixedSize, filterProvider);
            }

            private static void ReadIsReadOnly(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "IsReadOnly", () => ((ModelComponentCollection)originalObject).IsReadOnly, filterProvider);
            }

            private static void ReadIsSynchronized(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
            {
                CreateProperty(carbonObject, "IsSynchronized", () => ((ModelComponentCollection)originalObject).IsSynchronized, filterProvider);
            }

            private static void ReadItem(TranslationCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
            {
                int ItemIndex = 0;
                CreateCollection<Translation>(originalObject, carbonObject, AmoTranslation.Read, item => CreateLabel("Item", ref ItemIndex), filterProvider, reporter, referenceResolver);
            }

            public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TranslationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
            {
                var nodes = new List<DynamicCarbonObjectNode>();

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TranslationCollection", parent.ObjectName));

                Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
                

                Logger.Info(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

                return nodes;
            }

            private static void BrowseItem(TranslationCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
            {
                int ItemIndex = 0;
                AddDynamicCollectionNodes<Translation>(originalObject, parent, nodes, item => CreateLabel("Item", ref ItemIndex), excludedTypeNames, AmoTranslation.ReadDynamicNodes);
            }
    }
}
