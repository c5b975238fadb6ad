namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using Microsoft.AnalysisServices.Tabular;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularTablePermission : AmoExtractBase
    {
        public static ICarbonObject Read(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularTablePermission", carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree) carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree) carbonObject).ObjectName)); 
		    
            #region Extract Actions 
		    
            Extract(
                () =>
                    {
                        ReadErrorMessage(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadFilterExpression(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadIsRemoved(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadModifiedTime(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadName(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadObjectType(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadRole(originalObject, carbonObject, referenceResolver);
                    });
		    
            Extract(
                () =>
                    {
                        ReadState(originalObject, carbonObject, filterProvider);
                    });
		    
            Extract(
                () =>
                    {
                        ReadTable(originalObject, carbonObject, referenceResolver);
                    });
		    
            #endregion Extract Actions
            Logger.Info(string.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree) carbonObject).ObjectName));
            return carbonObject;
        }
        #region Read Definitions
        
        private static void ReadErrorMessage(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(
                carbonObject,
                "ErrorMessage",
                () =>
                    {
                        return originalObject.ErrorMessage;
                    }, filterProvider);
        }
        
        private static void ReadFilterExpression(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(
                carbonObject,
                "FilterExpression",
                () =>
                    {
                        return originalObject.FilterExpression;
                    }, filterProvider);
        }
        
        private static void ReadIsRemoved(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<bool>(
                carbonObject,
                "IsRemoved",
                () =>
                    {
                        return originalObject.IsRemoved;
                    }, filterProvider);
        }
        
        private static void ReadModifiedTime(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<DateTime>(
                carbonObject,
                "ModifiedTime",
                () =>
                    {
                        return originalObject.ModifiedTime;
                    }, filterProvider);
        }
        
        private static void ReadName(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<string>(
                carbonObject,
                "Name",
                () =>
                    {
                        return originalObject.Name;
                    }, filterProvider);
        }
        
        private static void ReadObjectType(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ObjectType>(
                carbonObject,
                "ObjectType",
                () =>
                    {
                        return originalObject.ObjectType;
                    }, filterProvider);
        }
        
        private static void ReadRole(TablePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<ModelRole>(
                () =>
                    {
                        return originalObject.Role;
                    }, "Role", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadState(TablePermission originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<ObjectState>(
                carbonObject,
                "State",
                () =>
                    {
                        return originalObject.State;
                    }, filterProvider);
        }
        
        private static void ReadTable(TablePermission originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
        {
            CreateDeferredReference<Table>(
                () =>
                    {
                        return originalObject.Table;
                    }, "Table", "Direct", carbonObject, referenceResolver);
        }
        #endregion Read Definitions
        #region Dynamic Read Definitions
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(TablePermission originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool conditionalResults = (true);
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularTablePermission", parent.ObjectName));
            if (!conditionalResults)
			{
				return nodes;
			}
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
		}
        #endregion DynamicReadDefinitions
    }
}
