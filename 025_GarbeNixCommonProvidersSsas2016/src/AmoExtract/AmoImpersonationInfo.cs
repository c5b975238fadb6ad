namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	/// <summary>
	/// Represents a wrapper class to a ImpersonationInfo object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public  class AmoImpersonationInfo : AmoExtractBase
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
		public static ICarbonObject Read(Microsoft.AnalysisServices.ImpersonationInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ImpersonationInfo", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadAccount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadImpersonationInfoSecurity(originalObject, carbonObject, filterProvider));
			Extract(() => ReadImpersonationMode(originalObject, carbonObject, filterProvider));
			Extract(() => ReadPassword(originalObject, carbonObject, filterProvider));

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		/// <summary>
		/// Reads the account.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadAccount(Microsoft.AnalysisServices.ImpersonationInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, "Account", () => originalObject.Account, filterProvider);
		}

		/// <summary>
		/// Reads the impersonation info security.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadImpersonationInfoSecurity(Microsoft.AnalysisServices.ImpersonationInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.ImpersonationInfoSecurity>(carbonObject, "ImpersonationInfoSecurity", () => originalObject.ImpersonationInfoSecurity, filterProvider);
		}

		/// <summary>
		/// Reads the impersonation mode.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadImpersonationMode(Microsoft.AnalysisServices.ImpersonationInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<Microsoft.AnalysisServices.ImpersonationMode>(carbonObject, "ImpersonationMode", () => originalObject.ImpersonationMode, filterProvider);
		}

		/// <summary>
		/// Reads the password.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		private static void ReadPassword(Microsoft.AnalysisServices.ImpersonationInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			ProviderExtractBase.CreateProperty<System.String>(carbonObject, "Password", () => originalObject.Password, filterProvider);
		}

		/// <summary>
		/// Reads the dynamic nodes.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>The list of reader nodes.</returns>
		/// <exception cref="System.ArgumentNullException">originalObject</exception>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.ImpersonationInfo originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool isValid = true;
			var nodes = new List<DynamicCarbonObjectNode>();

			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ImpersonationInfo", parent.ObjectName));
			
			if (!isValid)
			{
				return nodes;
			}
			
			ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
	}
}
