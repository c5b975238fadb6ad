using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularModelRoleMember : AmoExtractBase
	{
		private static void PreProcessCarbonObject(ref Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel) //This method allows for the overriding of the processing if needed.
		{
            //Redirect processing to ExternalModelRoleMember
			if ((originalObject as Microsoft.AnalysisServices.Tabular.ExternalModelRoleMember) != null)
			{
				Microsoft.AnalysisServices.Tabular.ExternalModelRoleMember originalExternalModelRoleMember = (Microsoft.AnalysisServices.Tabular.ExternalModelRoleMember) originalObject;
				AmoTabularExternalModelRoleMember.Read(originalExternalModelRoleMember, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                cancel = true;
                return;
			}
            //Redirect processing to WindowsModelRoleMember
			if ((originalObject as Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember) != null)
			{
				Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalWindowsModelRoleMember = (Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember) originalObject;
				AmoTabularWindowsModelRoleMember.Read(originalWindowsModelRoleMember, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                cancel = true;
                return;
			}
		}
		
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularModelRoleMember", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			bool cancel = false;
			
			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			
			if (cancel)
			{
				Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
				return carbonObject;
			}
			
			Extract( () => ReadIsRemoved(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadMemberID(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadMemberName(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadModifiedTime(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadName(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadObjectType(originalObject, carbonObject, filterProvider) );
			
			Extract( () => ReadRole(originalObject, carbonObject, referenceResolver) );
			
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<bool>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}
		
		private static void ReadMemberID(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "MemberID", () => originalObject.MemberID, filterProvider);
		}
		
		private static void ReadMemberName(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "MemberName", () => originalObject.MemberName, filterProvider);
		}
		
		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}
		
		private static void ReadName(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}
		
		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}
		
		private static void ReadRole(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference<Microsoft.AnalysisServices.Tabular.ModelRole>(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
		}
		
		
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.ModelRoleMember originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
		    bool recusive = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularModelRoleMember", parent.ObjectName));
			
			if (!recusive)
			{
				return nodes;
			}
			//No dynamic children
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
