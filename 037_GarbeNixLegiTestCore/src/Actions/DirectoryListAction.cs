/*
 * Builds a test step that turns a directory reference asset into a grid of file entries and stores
 * it as a test resource. The options created in CreateOptions live in CreationParameters and are
 * read and written through the typed properties by the same key strings. ValidateParameters checks
 * those values. CreateStatements emits CodeDom statements that read the asset into a local named
 * "directory" and then store the result of a call to the static Load under TargetResourceKey. At
 * run time Load lists files through DirectoryListEnumerator, optionally filters the rows, and
 * wraps them in a Grid whose columns GetColumns also reports.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Filtering;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Elements;
using App.Validation;
using System.IO;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class DirectoryListAction 
		: TestStepAction, IGridColumnProvider
	{
        /// <summary>
        /// Passes the fixed type id and a new option group to the base class, then sets the display
        /// name, the directory category and the icon path data.
        /// </summary>
        public DirectoryListAction()
			: base(UniqueActionTypeId, CreateOptions())
		{
			Name = LoadDirectoryContentName;
			TestCategory = DirectoryTestCategory.Instance;
			this.IconGeometry = "M2,9.9L2,22 30,22 30,9.9z M2,2L2,7.9 30,7.9 30,6 16.5,6C14.8,6,13.3,4.8,12.9,3.1L12.6,2z M1.7,0L12.9,0C13.6,0,14.3,0.5,14.5,1.3L14.8,2.6C15.0,3.4,15.7,4,16.5,4L30.2,4C31.2,4,32,4.7,32,5.7L32,22.2C32,23.2,31.2,24,30.2,24L1.7,24C0.7,24,0,23.2,0,22.2L0,1.7C0,0.7,0.7,0,1.7,0z";
        }

		/// <summary>
		/// Fixed identity of this action type, handed to the base constructor by every instance.
		/// </summary>
		public static readonly Guid UniqueActionTypeId = new Guid("1AD8343F-68F2-4C01-800A-DBAF4E63B69F");
		
		internal const string LoadDirectoryContentName = "Load Directory Content";
		
		/// <summary>
		/// Each option key here must match the key string used by the matching property accessor
		/// below, since the accessors look values up by that string. Recursive defaults to false,
		/// and the three string options default to empty.
		/// </summary>
		private static IOptionGroup CreateOptions()
		{
			var result = new OptionGroup("DirectoryListAction", Strings.DirectoryListAction_CreateOptions_Load_Directory_Content, Strings.DirectoryListAction_CreateOptions_Configure_the_parameters_to_load_a_grid_which_represents_the_file_content_of_a_directory);

			// Only assets from the CoreAssetGroups.Directories group are offered by this picker.
			result.Add(new TestAssetPickerOption("DirectoryReferenceAssetUniqueId", Strings.DirectoryListAction_CreateOptions_Directory_reference_asset, Strings.DirectoryListAction_CreateOptions_The_asset_containing_the_reference_to_the_directory_to_load, new Guid[] { CoreAssetGroups.Directories }));
			result.Add(new GeneratedResourceKeyOption("TargetResourceKey", Strings.ExecuteQueryGridAction_CreateOptions_Resource_key, Strings.ExecuteQueryGridAction_CreateOptions_The_key_to_give_to_the_grid_placed_in_the_test_resources, false));
			result.Add(new BoolOption("Recursive", Strings.DirectoryListAction_CreateOptions_Include_sub_directories, Strings.DirectoryListAction_CreateOptions_True_if_the_content_of_sub_directories_should_be_included_in_the_list_, false));
			result.Add(new StringOption("FileMatch", Strings.DirectoryListAction_CreateOptions_File_match_expression, Strings.DirectoryListAction_CreateOptions_The_regular_expression_used_to_filter_file_names__or_empty_to_match_all_retrieved_file_names, String.Empty, true));
			result.Add(new StringOption("Wildcard", Strings.DirectoryListAction_CreateOptions_Wildcard, Strings.DirectoryListAction_CreateOptions_The_DOS_style_wildcard_to_use_to_select_retrieved_file_names__or_empty_to_retrieve_all_files, String.Empty, true));
			result.Add(new StringOption("FilterExpression", Strings.GridFilterAction_CreateOptions_Filter_text, Strings.GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid, String.Empty));
			return result;
		}

        public bool HasImplicitConnection
        {
            get;
            set;
        }
		
        public bool HasImplicitResourceKey
        {
            get;
            set;
        }
		
		public Guid DirectoryReferenceAssetUniqueId
		{
			get
			{
                
return CreationParameters.ComposedOptions<Guid>()["DirectoryReferenceAssetUniqueId"];			}
			set
			{
                
CreationParameters.ComposedOptions<Guid>()["DirectoryReferenceAssetUniqueId"] = value;			}
		}
		
		
		public string TargetResourceKey
		{
			get
			{
                
return CreationParameters.StringOptions["TargetResourceKey"];			}
			set
			{
                
CreationParameters.StringOptions["TargetResourceKey"] = value;			}
		}
		
		
		public Boolean Recursive
		{
			get
			{
                
return CreationParameters.BoolOptions["Recursive"];			}
			set
			{
                
CreationParameters.BoolOptions["Recursive"] = value;			}
		}
		
		
		public string FileMatch
		{
			get
			{
                
return CreationParameters.StringOptions["FileMatch"];			}
			set
			{
                
CreationParameters.StringOptions["FileMatch"] = value;			}
		}
		
		
		public string Wildcard
		{
			get
			{
                
return CreationParameters.StringOptions["Wildcard"];			}
			set
			{
                
CreationParameters.StringOptions["Wildcard"] = value;			}
		}
		
		
		/// <summary>
		/// Of the option-backed properties, this setter is the only one that raises PropertyChanged
		/// after writing the value.
		/// </summary>
		public string FilterExpression
		{
			get
			{
                
return CreationParameters.StringOptions["FilterExpression"];			}
			set
			{
                
CreationParameters.StringOptions["FilterExpression"] = value;
RaisePropertyChanged("FilterExpression");			}
		}
		
		public override ElementEditor CreateUserEditorControl()
		{
			return new DirectoryListActionEditor(this);
		}

		/// <summary>
		/// These three values may come from test parameters. GetLoadExpression matches this by
		/// emitting them through GetParameterExpression, while Recursive is emitted as a fixed
		/// literal.
		/// </summary>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get 
			{
                
				yield return "FileMatch";				
				yield return "Wildcard";				
				yield return "FilterExpression";			}
		}

		/// <summary>
		/// All failing checks are collected, not just the first. The "no asset selected" and "asset
		/// not found" errors never both appear, because the lookup only runs for a non-empty Guid.
		/// An empty FileMatch or Wildcard skips its check. A wildcard such as "*.txt" passes,
		/// because '*' and '.' are not in Path.GetInvalidPathChars.
		/// </summary>
		protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(GarbeNix.LegiTest.Contracts.Core.IParameterProvider parameterProvider)
		{
			return ValidationResultFactory.Create(errors =>
			{
				if (DirectoryReferenceAssetUniqueId == Guid.Empty)
				    errors.Add(Strings.DirectoryListAction_ValidateParameters_No_directory_reference_asset_selected);
				else if (this.GetAsset(DirectoryReferenceAssetUniqueId) == null)
				    errors.Add(Strings.DirectoryListAction_ValidateParameters_Directory_reference_asset_selected_could_not_be_found);

				if (String.IsNullOrWhiteSpace(TargetResourceKey))
				    errors.Add(Strings.DirectoryListAction_ValidateParameters_No_target_resource_key_selected);

				if (!String.IsNullOrEmpty(FileMatch) && !RegexHelper.IsValid(FileMatch))
				    errors.Add(Strings.DirectoryListAction_ValidateParameters_The_file_match_regular_expression_entered_is_invalid);

				if (!String.IsNullOrEmpty(Wildcard) && Wildcard.IndexOfAny(Path.GetInvalidPathChars()) >= 0)
				    errors.Add(Strings.DirectoryListAction_ValidateParameters_The_wildcard_entered_is_invalid);
			});
		}

		/// <summary>
		/// Because this is an iterator, the null checks and the asset lookup run only when the
		/// sequence is first enumerated, not when the method is called. The variable name
		/// "directory" passed to ReadToVariable must match the name given to GetLoadExpression, or
		/// the generated load call would refer to an undeclared local.
		/// </summary>
		public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
            
			if (container == null)
				throw new ArgumentNullException("container");

			if (context == null)
				throw new ArgumentNullException("context");

			var asset = container.GetAsset(DirectoryReferenceAssetUniqueId);

            if (asset == null)
				throw new InvalidOperationException(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Cannot create directory list action for directory reference asset not contained in the test suite  - '{0}'.", DirectoryReferenceAssetUniqueId));

			foreach (CodeStatement codeStatement in asset.ReadToVariable("directory"))			
				yield return codeStatement;
				
			yield return context.TestResources.Store(TargetResourceKey, GetLoadExpression("directory"));			
			
		}

		/// <summary>
		/// Builds a call to the static Load, with the arguments in its parameter order: directory,
		/// wildcard, fileMatch, recursive, filter. An empty variable name is rejected with
		/// ArgumentNullException, just like null.
		/// </summary>
		public CodeMethodInvokeExpression GetLoadExpression(string directoryVariableName)
		{
			
			if (string.IsNullOrEmpty(directoryVariableName))
			    throw new ArgumentNullException("directoryVariableName");

			var method = new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(DirectoryListAction)), "Load");
			var wildcardArgument = GetParameterExpression<string>(() => Wildcard);			
			var fileMatchArgument = GetParameterExpression<string>(() => FileMatch);			
			var recursiveArgument = new CodePrimitiveExpression(Recursive);			
			var filterArgument = GetParameterExpression<string>(() => FilterExpression);			return new CodeMethodInvokeExpression(method, new CodeVariableReferenceExpression(directoryVariableName), wildcardArgument, fileMatchArgument, recursiveArgument, filterArgument);			
		}
		
		/// <summary>
		/// Yields the stored id even when it is Guid.Empty, so callers see exactly one id in every
		/// case.
		/// </summary>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			yield return DirectoryReferenceAssetUniqueId;
		}
		
		/// <summary>
		/// Declares a single IGrid resource under TargetResourceKey, the same key that
		/// CreateStatements stores the loaded grid under.
		/// </summary>
		public override IEnumerable<ITestResource> GeneratedTestResources
		{
			get
			{
				yield return new TestResource(this, TargetResourceKey, typeof(IGrid).FullName, "Grid");
			}
		}

        /// <summary>
        /// Uses the current option values directly, with no parameter substitution.
        /// </summary>
        public IGrid Load(string directoryPath)
        {
            return Load(directoryPath, Wildcard, FileMatch, Recursive, FilterExpression);
        }

        /// <summary>
        /// A null or empty filterExpression skips FilterFactory and wraps the raw enumerator. The
        /// enumerator, and the filtered sequence when there is one, are disposed as soon as the
        /// Grid constructor returns.
        /// </summary>
        public static IGrid Load(string directoryPath, string wildcard, string fileMatch, bool recursive, string filterExpression)
        {
            using (var files = new DirectoryListEnumerator(directoryPath, wildcard, fileMatch, recursive))
            {
                if (String.IsNullOrEmpty(filterExpression))
                    return new Grid(files, false);

                using (var filteredFunctions = FilterFactory.Create(filterExpression).Apply(files))
                {
                    return new Grid(filteredFunctions, false);
                }
            }
        }
		
		/// <summary>
		/// The suite argument is not consulted, so every instance reports the same column list from
		/// DirectoryListEnumerator.
		/// </summary>
		public IList<GridColumn> GetColumns(ITestSuite suite)
		{
			return DirectoryListEnumerator.CreateColumns();
		}
	}
}
