namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using Microsoft.AnalysisServices;

    using GarbeNix.CarbonFramework;
    using Carbon = GarbeNix.CarbonFramework.Providers;
    using S2012 = Microsoft.AnalysisServices;
    using System.Globalization;

    /// <summary>
    /// AmoDataSourcePermission
    /// </summary>
    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataSourcePermission : AmoExtractBase
    {

        public static ICarbonObject Read(
            S2012.DataSourcePermission originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            Carbon.IProgressReporter reporter,
            Carbon.IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourcePermission", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
			Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
			Extract(() => ReadID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
			Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadParentDatabase(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadProcess(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRead(originalObject, carbonObject, filterProvider));
			Extract(() => ReadReadDefinition(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));
			Extract(() => ReadRoleID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadWrite(originalObject, carbonObject, filterProvider));
			Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
        }

		private static void ReadAnnotations(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider,
			Carbon.IProgressReporter reporter,
			Carbon.IReferenceResolver referenceResolver)
		{

			Carbon.ProviderExtractBase.CreateObject<S2012.AnnotationCollection>(
					carbonObject,
					"Annotations",
					() => { return originalObject.Annotations; },
					AmoAnnotationCollection.Read,
					filterProvider,
					reporter,
					referenceResolver
			);
		}

		private static void ReadCreatedTimestamp(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<DateTime>(
				carbonObject,
				"CreatedTimestamp",
				() => { return originalObject.CreatedTimestamp; },
				filterProvider);
		}

		private static void ReadDescription(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<string>(
				carbonObject,
				"Description",
				() => { return originalObject.Description; },
				filterProvider);
		}

		private static void ReadID(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<string>(
				carbonObject,
				"ID",
				() => { return originalObject.ID; },
				filterProvider);
		}

		private static void ReadIsLoaded(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<bool>(
				carbonObject,
				"IsLoaded",
				() => { return originalObject.IsLoaded; },
				filterProvider);
		}

		private static void ReadLastSchemaUpdate(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<DateTime>(
				carbonObject,
				"LastSchemaUpdate",
				() => { return originalObject.LastSchemaUpdate; },
				filterProvider);
		}

		private static void ReadName(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<string>(
				carbonObject,
				"Name",
				() => { return originalObject.Name; },
				filterProvider);
		}

		private static void ReadParentDatabase(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			Carbon.IReferenceResolver referenceResolver)
		{

			Carbon.ProviderExtractBase.CreateDeferredReference<S2012.Database>( 
				() => { return originalObject.ParentDatabase; },
				"ParentDatabase", 
				"Direct", 
				carbonObject, 
				referenceResolver);
		}

		private static void ReadParentServer(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			Carbon.IReferenceResolver referenceResolver)
		{

			Carbon.ProviderExtractBase.CreateDeferredReference<S2012.Server>( 
				() => { return originalObject.ParentServer; },
				"ParentServer", 
				"Direct", 
				carbonObject, 
				referenceResolver);
		}

		private static void ReadProcess(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<bool>(
				carbonObject,
				"Process",
				() => { return originalObject.Process; },
				filterProvider);
		}

		private static void ReadRead(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<S2012.ReadAccess>(
				carbonObject,
				"Read",
				() => { return originalObject.Read; },
				filterProvider);
		}

		private static void ReadReadDefinition(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<S2012.ReadDefinitionAccess>(
				carbonObject,
				"ReadDefinition",
				() => { return originalObject.ReadDefinition; },
				filterProvider);
		}

		private static void ReadRole(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			Carbon.IReferenceResolver referenceResolver)
		{

			Carbon.ProviderExtractBase.CreateDeferredReference<S2012.Role>( 
				() => { return originalObject.Role; },
				"Role", 
				"Direct", 
				carbonObject, 
				referenceResolver);
		}

		private static void ReadRoleID(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<string>(
				carbonObject,
				"RoleID",
				() => { return originalObject.RoleID; },
				filterProvider);
		}

		private static void ReadSiteID(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<string>(
				carbonObject,
				"SiteID",
				() => { return originalObject.SiteID; },
				filterProvider);
		}

		private static void ReadWrite(
			S2012.DataSourcePermission originalObject,
			ICarbonObject carbonObject,
			IFilterProvider filterProvider)
		{

			Carbon.ProviderExtractBase.CreateProperty<S2012.WriteAccess>(
				carbonObject,
				"Write",
				() => { return originalObject.Write; },
				filterProvider);
		}

        /// <summary>
        /// Reads dynamic nodes.
        /// </summary>
        /// <param name="excludedTypeNames">This list of type names must be checked before processing each dynamic node. If contained in this list, the particular node must be skipped.</param>
        /// <returns>The dynamic child nodes read from this DataSourcePermission.</returns>
        public static IEnumerable<Carbon.DynamicCarbonObjectNode> ReadDynamicNodes(
            S2012.DataSourcePermission originalObject, 
            Carbon.DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var hasOutputDynamicChildren = true;
            var nodes = new List<Carbon.DynamicCarbonObjectNode>();

            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataSourcePermission", parent.ObjectName));

            if (!hasOutputDynamicChildren)
            {
                return nodes;
            }
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            Carbon.ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

		private static void BrowseAnnotations(
			S2012.DataSourcePermission originalObject,
			Carbon.DynamicCarbonObjectNode parent,
			ISet<string> excludedTypeNames,
			IList<Carbon.DynamicCarbonObjectNode> nodes)
		{

			Carbon.ProviderExtractBase.AddDynamicNode<S2012.AnnotationCollection>(
				parent,
				nodes,
				"Annotations",
				() => { return originalObject.Annotations; },
				excludedTypeNames,
				AmoAnnotationCollection.ReadDynamicNodes);
		}
    }
}
