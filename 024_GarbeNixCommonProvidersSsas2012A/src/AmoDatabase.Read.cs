#pragma warning disable 5215
#pragma warning disable 1591
#pragma warning disable 1587
#pragma warning disable 1570
using System;
using System.Globalization;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Providers.Ssas.Properties;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	/// <summary>
	///  Extraction implementation for Database
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public partial class AmoDatabase : AmoExtractBase
	{

		#region declaring pre and post process partial methods

		static partial void PreProcessCarbonObject(ref Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref Boolean cancel);

		static partial void PostProcessCarbonObject(ref Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount);
		#endregion

		/// <summary>
		///  Extracts a AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> object to a Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> object.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> object to extract.
		/// </param>
		/// <param name="carbonObject">
		///  An existing Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted object will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		/// <returns>
		///  Returns a Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>, extracted from <paramref name="originalObject"/>, based on the given parameters.
		/// </returns>
		public static ICarbonObject Read(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if(carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}
			Logger.Info(string.Format(
					CultureInfo.CurrentCulture,
					"Began Processing Object {0}.{1} : Database",
					carbonObject.Parent == null
							? string.Empty
							: carbonObject.Parent.ObjectName,
					carbonObject.ObjectName));
			Boolean cancel = false;

			PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
			if(cancel) 
			{ 
				Logger.Info(string.Format(
					CultureInfo.CurrentCulture,
					"Finished Processing Object {0}",
					carbonObject.ObjectName));
				return carbonObject;
			}
						
			Extract(() =>
			{
				ReadAccounts(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadAggregationPrefix(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadAssemblies(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadCollation(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadCompatibilityLevel(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadCreatedTimestamp(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadCubes(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDatabasePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDataSourceImpersonationInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDataSources(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDataSourceViews(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDbStorageLocation(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadDescription(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadDimensions(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDirectQueryMode(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadDismissedValidationResults(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadDismissedValidationRules(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadEstimatedSize(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadID(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadImagePath(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadImageUniqueID(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadImageUrl(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadImageVersion(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadIsLoaded(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadLanguage(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadLastProcessed(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadLastUpdate(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadMasterDataSourceID(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadMiningStructures(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadModelType(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadName(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadProcessingPriority(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadReadWriteMode(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadRoles(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadSiteID(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadState(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadStorageEngineUsed(originalObject, carbonObject, filterProvider);
			});

			Extract(() =>
			{
				ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver);
			});

			Extract(() =>
			{
				ReadVisible(originalObject, carbonObject, filterProvider);
			});
	
			PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

			Logger.Info(string.Format(
					CultureInfo.CurrentCulture,
					"Finished Processing Object {0}",
					carbonObject.ObjectName));

			return carbonObject;
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Accounts from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Accounts.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Accounts from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadAccounts(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<AccountCollection>(
				carbonObject,
				"Accounts",
				() => originalObject.Accounts,
				AmoAccountCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.AggregationPrefix from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.AggregationPrefix.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .AggregationPrefix from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadAggregationPrefix(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"AggregationPrefix",
				() => originalObject.AggregationPrefix,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Annotations from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Annotations.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Annotations from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadAnnotations(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<AnnotationCollection>(
				carbonObject,
				"Annotations",
				() => originalObject.Annotations,
				AmoAnnotationCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Assemblies from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Assemblies.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Assemblies from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadAssemblies(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<AssemblyCollection>(
				carbonObject,
				"Assemblies",
				() => originalObject.Assemblies,
				AmoAssemblyCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Collation from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Collation.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Collation from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadCollation(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"Collation",
				() => originalObject.Collation,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.CompatibilityLevel from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.CompatibilityLevel.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .CompatibilityLevel from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadCompatibilityLevel(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Int32>(
				carbonObject,
				"CompatibilityLevel",
				() => originalObject.CompatibilityLevel,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.CreatedTimestamp from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.CreatedTimestamp.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .CreatedTimestamp from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadCreatedTimestamp(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<DateTime>(
				carbonObject,
				"CreatedTimestamp",
				() => originalObject.CreatedTimestamp,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Cubes from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Cubes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Cubes from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadCubes(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<CubeCollection>(
				carbonObject,
				"Cubes",
				() => originalObject.Cubes,
				AmoCubeCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DatabasePermissions from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DatabasePermissions.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DatabasePermissions from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDatabasePermissions(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DatabasePermissionCollection>(
				carbonObject,
				"DatabasePermissions",
				() => originalObject.DatabasePermissions,
				AmoDatabasePermissionCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DataSourceImpersonationInfo from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DataSourceImpersonationInfo.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DataSourceImpersonationInfo from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDataSourceImpersonationInfo(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<ImpersonationInfo>(
				carbonObject,
				"DataSourceImpersonationInfo",
				() => originalObject.DataSourceImpersonationInfo,
				AmoImpersonationInfo.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DataSources from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DataSources.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DataSources from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDataSources(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DataSourceCollection>(
				carbonObject,
				"DataSources",
				() => originalObject.DataSources,
				AmoDataSourceCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DataSourceViews from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DataSourceViews.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DataSourceViews from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDataSourceViews(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DataSourceViewCollection>(
				carbonObject,
				"DataSourceViews",
				() => originalObject.DataSourceViews,
				AmoDataSourceViewCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DbStorageLocation from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DbStorageLocation.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DbStorageLocation from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadDbStorageLocation(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"DbStorageLocation",
				() => originalObject.DbStorageLocation,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Description from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Description.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Description from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadDescription(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"Description",
				() => originalObject.Description,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Dimensions from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Dimensions.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Dimensions from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDimensions(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DimensionCollection>(
				carbonObject,
				"Dimensions",
				() => originalObject.Dimensions,
				AmoDimensionCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DirectQueryMode from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DirectQueryMode.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DirectQueryMode from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadDirectQueryMode(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<DirectQueryMode>(
				carbonObject,
				"DirectQueryMode",
				() => originalObject.DirectQueryMode,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DismissedValidationResults from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DismissedValidationResults.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DismissedValidationResults from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDismissedValidationResults(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DismissedValidationResultCollection>(
				carbonObject,
				"DismissedValidationResults",
				() => originalObject.DismissedValidationResults,
				AmoDismissedValidationResultCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.DismissedValidationRules from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.DismissedValidationRules.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .DismissedValidationRules from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadDismissedValidationRules(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<DismissedValidationRuleCollection>(
				carbonObject,
				"DismissedValidationRules",
				() => originalObject.DismissedValidationRules,
				AmoDismissedValidationRuleCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.EstimatedSize from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.EstimatedSize.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .EstimatedSize from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadEstimatedSize(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Int64>(
				carbonObject,
				"EstimatedSize",
				() => originalObject.EstimatedSize,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ID from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ID.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ID from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadID(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"ID",
				() => originalObject.ID,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ImagePath from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ImagePath.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ImagePath from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadImagePath(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"ImagePath",
				() => originalObject.ImagePath,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ImageUniqueID from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ImageUniqueID.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ImageUniqueID from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadImageUniqueID(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"ImageUniqueID",
				() => originalObject.ImageUniqueID,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ImageUrl from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ImageUrl.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ImageUrl from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadImageUrl(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"ImageUrl",
				() => originalObject.ImageUrl,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ImageVersion from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ImageVersion.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ImageVersion from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadImageVersion(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"ImageVersion",
				() => originalObject.ImageVersion,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.IsLoaded from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.IsLoaded.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .IsLoaded from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadIsLoaded(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Boolean>(
				carbonObject,
				"IsLoaded",
				() => originalObject.IsLoaded,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Language from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Language.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Language from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadLanguage(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Int32>(
				carbonObject,
				"Language",
				() => originalObject.Language,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.LastProcessed from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.LastProcessed.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .LastProcessed from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadLastProcessed(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<DateTime>(
				carbonObject,
				"LastProcessed",
				() => originalObject.LastProcessed,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.LastSchemaUpdate from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.LastSchemaUpdate.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .LastSchemaUpdate from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadLastSchemaUpdate(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<DateTime>(
				carbonObject,
				"LastSchemaUpdate",
				() => originalObject.LastSchemaUpdate,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.LastUpdate from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.LastUpdate.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .LastUpdate from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadLastUpdate(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<DateTime>(
				carbonObject,
				"LastUpdate",
				() => originalObject.LastUpdate,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.MasterDataSourceID from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.MasterDataSourceID.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .MasterDataSourceID from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadMasterDataSourceID(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"MasterDataSourceID",
				() => originalObject.MasterDataSourceID,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.MiningStructures from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.MiningStructures.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .MiningStructures from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadMiningStructures(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<MiningStructureCollection>(
				carbonObject,
				"MiningStructures",
				() => originalObject.MiningStructures,
				AmoMiningStructureCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ModelType from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ModelType.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ModelType from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadModelType(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<ModelType>(
				carbonObject,
				"ModelType",
				() => originalObject.ModelType,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Name from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Name.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Name from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadName(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"Name",
				() => originalObject.Name,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ProcessingPriority from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ProcessingPriority.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ProcessingPriority from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadProcessingPriority(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Int32>(
				carbonObject,
				"ProcessingPriority",
				() => originalObject.ProcessingPriority,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.ReadWriteMode from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.ReadWriteMode.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .ReadWriteMode from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadReadWriteMode(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<ReadWriteMode>(
				carbonObject,
				"ReadWriteMode",
				() => originalObject.ReadWriteMode,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Roles from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Roles.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Roles from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadRoles(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<RoleCollection>(
				carbonObject,
				"Roles",
				() => originalObject.Roles,
				AmoRoleCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.SiteID from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.SiteID.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .SiteID from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadSiteID(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<String>(
				carbonObject,
				"SiteID",
				() => originalObject.SiteID,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.State from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.State.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .State from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadState(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<AnalysisState>(
				carbonObject,
				"State",
				() => originalObject.State,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.StorageEngineUsed from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.StorageEngineUsed.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .StorageEngineUsed from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadStorageEngineUsed(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<StorageEngineUsed>(
				carbonObject,
				"StorageEngineUsed",
				() => originalObject.StorageEngineUsed,
				filterProvider);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Translations from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Translations.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Translations from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		/// <param name="reporter">
		///  Progress reporting to use while extract.
		/// </param>
		/// <param name="referenceResolver">
		///  Reference resolver to use while extracting.
		/// </param>
		private static void ReadTranslations(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<TranslationCollection>(
				carbonObject,
				"Translations",
				() => originalObject.Translations,
				AmoTranslationCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
		}

		/// <summary>
		///  Extract the Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see>.Visible from the AMO <cref see="Microsoft.AnalysisServices.Database">Database</see>.Visible.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO <cref see="Microsoft.AnalysisServices.Database">Database</see> to extract .Visible from.
		/// </param>
		/// <param name="carbonObject">
		///  The Carbon <cref see="GarbeNix.CarbonFramework.Database">Database</see> to which the extracted property will be added.
		/// </param>
		/// <param name="filterProvider">
		///  Filtering criteria to use while extracting.
		/// </param>
		private static void ReadVisible(Database originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty<Boolean>(
				carbonObject,
				"Visible",
				() => originalObject.Visible,
				filterProvider);
		}

		/// <summary>
		///  Read from a dynamic <cref see="Microsoft.AnalysisServices.Database">Database</see> object into a collection of <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode">DynamicCarbonObjectNode</see>s.
		/// </summary>
		/// <param name="originalObject">
		///  The dynamic Database object to extract data from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. All extracted child nodes will have this node as their <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <returns>
		///  Collection of <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode">DynamicCarbonObjectNode</see>s extracted from the given dynamic Database.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			Boolean cancel = false;
			
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(
					CultureInfo.CurrentCulture,
					"Began reading dynamic children for object {0} : Database",
					parent.ObjectName));
			
			if(cancel) 
			{
				return nodes; 
			}
			Extract(() =>
			{
				BrowseDismissedValidationRules(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDismissedValidationResults(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDataSourceImpersonationInfo(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDimensions(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseCubes(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseMiningStructures(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseAssemblies(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDataSources(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDataSourceViews(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseAccounts(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseRoles(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseDatabasePermissions(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseTranslations(originalObject, parent, excludedTypeNames, nodes);
			});

			Extract(() =>
			{
				BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes);
			});
			Logger.Info(string.Format(
					CultureInfo.CurrentCulture,
					"Finished loading from dynamic object {0}",
					parent.ObjectName));
	
			return nodes;
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DismissedValidationRules to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DismissedValidationRules from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DismissedValidationRules will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DismissedValidationRules.
		/// </param>
		private static void BrowseDismissedValidationRules(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DismissedValidationRuleCollection>(
				parent,
				nodes,
				"DismissedValidationRules",
				() => originalObject.DismissedValidationRules,
				excludedTypeNames,
				AmoDismissedValidationRuleCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DismissedValidationResults to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DismissedValidationResults from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DismissedValidationResults will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DismissedValidationResults.
		/// </param>
		private static void BrowseDismissedValidationResults(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DismissedValidationResultCollection>(
				parent,
				nodes,
				"DismissedValidationResults",
				() => originalObject.DismissedValidationResults,
				excludedTypeNames,
				AmoDismissedValidationResultCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DataSourceImpersonationInfo to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DataSourceImpersonationInfo from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DataSourceImpersonationInfo will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DataSourceImpersonationInfo.
		/// </param>
		private static void BrowseDataSourceImpersonationInfo(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<ImpersonationInfo>(
				parent,
				nodes,
				"DataSourceImpersonationInfo",
				() => originalObject.DataSourceImpersonationInfo,
				excludedTypeNames,
				AmoImpersonationInfo.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Dimensions to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Dimensions from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Dimensions will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Dimensions.
		/// </param>
		private static void BrowseDimensions(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DimensionCollection>(
				parent,
				nodes,
				"Dimensions",
				() => originalObject.Dimensions,
				excludedTypeNames,
				AmoDimensionCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Cubes to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Cubes from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Cubes will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Cubes.
		/// </param>
		private static void BrowseCubes(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<CubeCollection>(
				parent,
				nodes,
				"Cubes",
				() => originalObject.Cubes,
				excludedTypeNames,
				AmoCubeCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.MiningStructures to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for MiningStructures from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for MiningStructures will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for MiningStructures.
		/// </param>
		private static void BrowseMiningStructures(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<MiningStructureCollection>(
				parent,
				nodes,
				"MiningStructures",
				() => originalObject.MiningStructures,
				excludedTypeNames,
				AmoMiningStructureCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Assemblies to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Assemblies from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Assemblies will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Assemblies.
		/// </param>
		private static void BrowseAssemblies(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AssemblyCollection>(
				parent,
				nodes,
				"Assemblies",
				() => originalObject.Assemblies,
				excludedTypeNames,
				AmoAssemblyCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DataSources to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DataSources from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DataSources will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DataSources.
		/// </param>
		private static void BrowseDataSources(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DataSourceCollection>(
				parent,
				nodes,
				"DataSources",
				() => originalObject.DataSources,
				excludedTypeNames,
				AmoDataSourceCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DataSourceViews to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DataSourceViews from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DataSourceViews will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DataSourceViews.
		/// </param>
		private static void BrowseDataSourceViews(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DataSourceViewCollection>(
				parent,
				nodes,
				"DataSourceViews",
				() => originalObject.DataSourceViews,
				excludedTypeNames,
				AmoDataSourceViewCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Accounts to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Accounts from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Accounts will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Accounts.
		/// </param>
		private static void BrowseAccounts(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AccountCollection>(
				parent,
				nodes,
				"Accounts",
				() => originalObject.Accounts,
				excludedTypeNames,
				AmoAccountCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Roles to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Roles from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Roles will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Roles.
		/// </param>
		private static void BrowseRoles(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<RoleCollection>(
				parent,
				nodes,
				"Roles",
				() => originalObject.Roles,
				excludedTypeNames,
				AmoRoleCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.DatabasePermissions to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for DatabasePermissions from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for DatabasePermissions will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for DatabasePermissions.
		/// </param>
		private static void BrowseDatabasePermissions(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<DatabasePermissionCollection>(
				parent,
				nodes,
				"DatabasePermissions",
				() => originalObject.DatabasePermissions,
				excludedTypeNames,
				AmoDatabasePermissionCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Translations to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Translations from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Translations will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Translations.
		/// </param>
		private static void BrowseTranslations(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<TranslationCollection>(
				parent,
				nodes,
				"Translations",
				() => originalObject.Translations,
				excludedTypeNames,
				AmoTranslationCollection.ReadDynamicNodes);
		}

		/// <summary>
		///  Add a dynamic wrapper for Database.Annotations to a collection of dynamic nodes.
		/// </summary>
		/// <param name="originalObject">
		///  The AMO Database object to extract a dynamic node for Annotations from.
		/// </param>
		/// <param name="parent">
		///  The dynamic Carbon parent node for this node. The dynamic wrapper for Annotations will have this node as its <see cref="GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode.Parent">Parent</see>.
		/// </param>
		/// <param name="excludedTypeNames">
		///  A collection of Type names to be excluded from the extraction.
		/// </param>
		/// <param name="nodes">
		///  The collection that will be enhanced with the dynamic wrapper for Annotations.
		/// </param>
		private static void BrowseAnnotations(Database originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode<AnnotationCollection>(
				parent,
				nodes,
				"Annotations",
				() => originalObject.Annotations,
				excludedTypeNames,
				AmoAnnotationCollection.ReadDynamicNodes);
		}
	}
}
#pragma warning restore 5215
#pragma warning restore 1591
#pragma warning restore 1587
#pragma warning restore 1570
