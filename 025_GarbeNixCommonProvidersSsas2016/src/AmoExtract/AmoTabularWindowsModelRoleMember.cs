namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	/// <summary>
	/// Represents a wrapper class to a WindowsModelRoleMember object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public  class AmoTabularWindowsModelRoleMember : AmoExtractBase
	{
		/// <summary>
		/// Reads the specified original object.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">Index of the item.</param>
		/// <param name="itemsCount">The items count.</param>
		/// <returns>ICarbonObject.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularWindowsModelRoleMember", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadIsRemoved(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMemberID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMemberName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadModifiedTime(originalObject, carbonObject, filterProvider));
			Extract(() => ReadName(originalObject, carbonObject, filterProvider));
			Extract(() => ReadObjectType(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRole(originalObject, carbonObject, referenceResolver));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		/// <summary>
		/// Reads the is removed.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}

		/// <summary>
		/// Reads the member ID.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadMemberID(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, "MemberID", () => originalObject.MemberID, filterProvider);
		}

		/// <summary>
		/// Reads the member name.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadMemberName(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, "MemberName", () => originalObject.MemberName, filterProvider);
		}

		/// <summary>
		/// Reads the modified time.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}

		/// <summary>
		/// Reads the name.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadName(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}

		/// <summary>
		/// Reads the object type.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}

		/// <summary>
		/// Reads the role.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadRole(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			ProviderExtractBase.CreateDeferredReference<Microsoft.AnalysisServices.Tabular.ModelRole >(() => originalObject.Role, "Role", "Direct", carbonObject, referenceResolver);
		}

		/// <summary>
		/// Reads the dynamic nodes.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>The list of reader nodes.</returns>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.WindowsModelRoleMember originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool isValid = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularWindowsModelRoleMember", parent.ObjectName));
			
			if (!isValid)
			{
				return nodes;
			}
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
