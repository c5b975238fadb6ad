using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Actions
{
	/// <summary>
	/// An action that makes LegiTest write a text file that is used by a test and is considered part of the environment
	/// setup of a test.
	/// </summary>
	public class FileCreateAction : TestStepAction
	{
		/// <summary>
		/// Gets the unique ID of this action type.
		/// </summary>
		public static readonly Guid UniqueActionTypeId = new Guid("C4E81E2B-22CE-461F-A2AE-A4962B8D02F7");

		/// <summary>
		/// The default title to use for a new instance of this action type.
		/// </summary>
		internal const string DisplayName = "File Create";

		/// <summary>
		/// Initializes a new instance of the <see cref="FileCreateAction"/> class.
		/// </summary>
		public FileCreateAction()
			: base(UniqueActionTypeId, CreateDefaultCreationParameters())
		{
			this.Name = DisplayName;
			this.TestCategory = FileTestCategory.Instance;
			this.IconGeometry = "M6.664,1.7809999 L8.4560003,1.7809999 13.135,6.4619999 13.135,14 2.1340001,14 2.1340001,6.664 3.714,6.664 3.714,12.42 11.555,12.42 11.555,7.1160002 7.8000002,7.1160002 7.8000002,3.362 6.664,3.362 z M1.888,0 L3.7579999,0 3.7579999,1.8900001 5.6479998,1.8900001 5.6479998,3.76 3.7579999,3.76 3.7579999,5.6490002 1.888,5.6490002 1.888,3.76 0,3.76 0,1.8900001 1.888,1.8900001 z";
		}

		private static IOptionGroup CreateDefaultCreationParameters()
		{
			var group = new OptionGroup("FileCreate", "File create", "Create a file on disk");
			// The target defaults to an empty string, which ValidateParameters reports as "No
			// target selected".
			group.Add(new FileOption("Target", "Target", "The name of the file to create", string.Empty, false));
			group.Add(new TestAssetPickerOption(
				"FileContentAssetUniqueId",
				"Text file asset",
				"The asset containing the content of the file",
				new[] { CoreAssetGroups.TextFiles }));
			// Overwrite defaults to false, so a new action fails the test when the target already
			// exists.
			group.Add(new BoolOption("Overwrite", "Overwrite", "True if any existing destination file should be overwritten/replaced.", false));
			return group;
		}

		/// <summary>
		/// Gets the property names of actions that support serialization/deserialization as YAML.
		/// </summary>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				// Only Target is exposed for YAML parameterization; the asset ID and Overwrite are
				// always taken from the stored options.
				yield return PropertyHelper.GetPropertyName<string>(() => this.Target);
			}
		}

		/// <summary>
		/// Gets a list of validation issues with the specified collection of instance specific values.
		/// </summary>
		/// <param name="parameterProvider">
		/// The collection of instance specific values, corresponding to the result of the
		/// <see cref="TestStepAction.CreationParameters"/> property.
		/// </param>
		/// <returns>
		/// An enumeration with all identified validation issues.
		/// </returns>
		protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
		{
			var ret = ValidationResultFactory.Create(errors =>
				{
					// The target is read through the parameter provider rather than the Target
					// property, so a value supplied for this instance is validated instead of the
					// stored default.
					if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.Target)))
					{
						errors.Add("No target selected");
					}

					// Without an asset ID there is nothing to look up, so the method stops here; a
					// missing target is still reported alongside this error.
					if (this.FileContentAssetUniqueId == Guid.Empty)
					{
						errors.Add("No text file asset selected");
						return;
					}

					// A non-empty ID can still point to an asset no longer in the suite;
					// CreateStatements throws in that case, so this reports it earlier as a
					// validation error.
					if (this.GetAsset(this.FileContentAssetUniqueId) == null)
					{
						errors.Add("Text file asset selected could not be found");
					}
				});
			return ret;
		}

		/// <summary>
		/// Gets or sets the target option value.
		/// </summary>
		public string Target
		{
			get { return this.CreationParameters.StringOptions["Target"]; }
			set { this.CreationParameters.StringOptions["Target"] = value; }
		}

		/// <summary>
		/// Gets or sets the file content asset unique ID option value.
		/// </summary>
		public Guid FileContentAssetUniqueId
		{
			get { return this.CreationParameters.ComposedOptions<Guid>()["FileContentAssetUniqueId"]; }
			set { this.CreationParameters.ComposedOptions<Guid>()["FileContentAssetUniqueId"] = value; }
		}

		/// <summary>
		/// Gets or sets the overwrite option value.
		/// </summary>
		public bool Overwrite
		{
			get { return this.CreationParameters.BoolOptions["Overwrite"]; }
			set { this.CreationParameters.BoolOptions["Overwrite"] = value; }
		}

		/// <summary>
		/// When implemented, creates a collection of C# statements that are interested to perform the action the actions
		/// are meant to perform.
		/// </summary>
		/// <param name="container">The container within which this action is a child item.</param>
		/// <param name="context">The generation context.</param>
		/// <returns>
		/// Returns an enumeration with code statements for the action.
		/// </returns>
		public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			if (context == null)
			{
				throw new ArgumentNullException("context");
			}

			// Fetch the asset we're about to install.

			var asset = container.GetAsset(this.FileContentAssetUniqueId);
			// Generation cannot proceed without the asset's content, so this fails hard instead of
			// emitting a test that would not compile.
			if (asset == null)
			{
				throw new InvalidOperationException(
					string.Format(
						CultureInfo.InvariantCulture,
						"Cannot create file create action for file content asset not contained in the test suite  - '{0}'.",
						this.FileContentAssetUniqueId));
			}

			// The asset's statements must come first: they declare the "fileContent" variable that
			// the WriteAllText call below refers to by name, so renaming either side breaks the
			// generated code.
			foreach (var stmt in asset.ReadToVariable("fileContent"))
			{
				yield return stmt;
			}

			var fileReference = new CodeTypeReferenceExpression(typeof(File));
			var fileExpression = this.GetParameterExpression(() => this.Target);

			// The overwrite check is decided at generation time, so the generated test only
			// contains the existence assertion when Overwrite was false; changing the option
			// requires regenerating the test.
			if (!this.Overwrite)
			{
				var fileExists = new CodeMethodInvokeExpression(fileReference, "Exists", fileExpression);
				// The failure message embeds the Target value as known now, while the existence
				// check uses the parameter expression, so a parameterized target can make the
				// message differ from the file actually checked.
				yield return new CodeConditionStatement(
					fileExists,
					container.GenerationTarget.AssertEmitter.Fail(this.UniqueId, this.Name, Strings.FileCreateAction_CreateStatements_File_Exists, string.Format(CultureInfo.CurrentCulture, Strings.FileCreateAction_Cannot_create_file_as_target_file___0___already_existed_and_overwrite_option_not_specified, this.Target))
					.ToArray());
			}

			// Generates something like this:
			//	File.WriteAllText(fileName, fileContent);

			var createStatement = new CodeExpressionStatement(
				new CodeMethodInvokeExpression(
					fileReference,
					"WriteAllText",
					fileExpression,
					new CodeVariableReferenceExpression("fileContent")));
			yield return createStatement;
		}

		#region TestResource Access

		/// <summary>
		/// Gets the asset unique IDs used by this action.
		/// </summary>
		/// <returns>The collection of used asset unique IDs, or an empty collection if no asset unique IDs are used.</returns>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			// The ID is yielded even when it is Guid.Empty, so callers see an empty ID for an
			// unconfigured action.
			yield return this.FileContentAssetUniqueId;
		}

		/// <summary>
		/// Gets a collection of generated test resources that the action generates or modifies.
		/// </summary>
		/// <remarks>
		/// This is merely information, it does not define what is actually generated, analyzed or modified; it can however
		/// be used to ensure that actions that operate on the same files/tables/etc are grouped together next to each other
		/// in the generated test scripts to improve the speed of reviews.
		/// </remarks>
		public override IEnumerable<ITestResource> GeneratedTestResources
		{
			get
			{
				// Nothing is declared here, so this action does not take part in grouping by
				// shared resources.
				yield break;
			}
		}

		#endregion
	}
}
