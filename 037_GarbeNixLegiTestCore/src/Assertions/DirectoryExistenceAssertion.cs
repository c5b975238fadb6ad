using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Assertions
{
	/// <summary>
	/// Represents a test assertion type that verifies the existence of a directory.
	/// </summary>
	public class DirectoryExistenceAssertion : TestAssertion
	{
		private const string TargetDirectoryKey = "TargetDirectoryPath";
		private const string ExistenceKey = "Exists";

		/// <summary>
		/// This identifier ties saved tests to this assertion type and must stay stable once tests
		/// have been stored.
		/// </summary>
		private static readonly Guid UniqueAssertionTypeId = new Guid("18c9edd7-ca37-4929-91d6-cf369b818ca7");
		private static readonly string AssertionName = Properties.Strings.DirectoryExistenceAssertion_FolderExistenceAssertionName_Directory_Existence_Assertion;

		/// <summary>
		/// Builds a fresh option group per instance so each assertion keeps its own path and
		/// expectation values.
		/// </summary>
		private static IOptionGroup CreateParameters()
		{
			var assertionParameters = new OptionGroup("DirectoryExistenceAssertion",
													  AssertionName,
													  Properties.Strings.DirectoryExistenceAssertion_CreateParameters_Asserts_whether_or_not_a_directory_exists);

			// The path defaults to an empty string, which ValidateParameters rejects until a path
			// is supplied.
			assertionParameters.Add(new FolderOption(TargetDirectoryKey,
													 Properties.Strings.DirectoryExistenceAssertion_CreateParameters_Target_Directory_Path,
													 Properties.Strings.DirectoryExistenceAssertion_CreateParameters_The_location_of_the_directory_in_question,
													 string.Empty,
													 false));

			// By default the directory is expected to exist.
			assertionParameters.Add(new BoolOption(ExistenceKey,
												   Properties.Strings.DirectoryExistenceAssertion_CreateParameters_Exists,
												   Properties.Strings.DirectoryExistenceAssertion_CreateParameters_Whether_the_directory_is_expected_to_exist_or_not,
												   true));
			return assertionParameters;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DirectoryExistenceAssertion"/> class.
		/// </summary>
		public DirectoryExistenceAssertion() : base(UniqueAssertionTypeId, CreateParameters())
		{
			this.Name = AssertionName;
			this.TestCategory = DirectoryTestCategory.Instance;
			this.IconGeometry = "M91.644997,71.609002 C95.931999,71.609002 98.713997,74.627999 98.791,78.837998 98.791,82.963998 95.931999,86.061997 91.644997,86.061997 87.434998,86.061997 84.577003,82.963998 84.577003,78.837998 84.577003,74.627999 87.513,71.609002 91.644997,71.609002 z M92.750999,30.782 C103.24,30.782 108,36.583001 108,43.172002 108,49.213002 104.268,53.183999 101.255,56.515 98.311996,59.773999 97.123001,62.870999 97.199997,66.446999 L97.199997,67.876 86.639999,67.876 86.561996,65.807 C86.322998,61.759 87.667999,57.626 91.244003,53.339001 93.786003,50.325001 95.848,47.784001 95.848,45.080003 95.848,42.299001 94.025002,40.476002 90.055,40.314 87.434998,40.314 84.253998,41.265 82.190002,42.700001 L79.494003,34.041001 C82.351997,32.373002 87.112,30.782 92.750999,30.782 z M80.497002,0 L82.019997,6.3900001 15.975,23.365 24.533001,74.318002 26.16,66.522004 33.243,33.870999 45.778999,30.660001 50.616001,22.379 108,7.6360013 104.793,23.094001 C101.449,21.638001 97.449997,20.781001 92.750999,20.781001 86.154999,20.781001 79.486,22.466 74.453003,25.404 L67.580002,29.416001 72.641998,45.672002 76.685997,58.710999 77.448997,58.180001 C76.717003,60.819001 76.422997,63.521001 76.572998,66.275002 L76.723999,70.344002 C76.426003,70.887002 76.161003,71.453004 75.920998,72.031998 L22.08,86.060998 0,20.089001 z";
		}

		/// <summary>
		/// Gets or sets the path of the directory whose existence is being tested.
		/// </summary>
		/// <value>
		/// The target directory path.
		/// </value>
		public string TargetDirectoryPath
		{
			// The path and expectation live in CreationParameters under the key constants, so
			// these properties never hold state of their own.
			get { return this.CreationParameters.StringOptions[TargetDirectoryKey]; }
			set { this.CreationParameters.StringOptions[TargetDirectoryKey] = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the target directory is expected to exist.
		/// </summary>
		/// <value>
		///   <c>true</c> if the target directory is expected to exist; otherwise, <c>false</c>.
		/// </value>
		public bool Exists
		{
			get { return this.CreationParameters.BoolOptions[ExistenceKey]; }
			set { this.CreationParameters.BoolOptions[ExistenceKey] = value; }
		}

		/// <summary>
		/// Creates the statements required to run this assertion for code generation.
		/// </summary>
		/// <param name="container">The container.</param>
		/// <param name="context">The context.</param>
		/// <returns></returns>
		public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			// Generated variable names are fixed; the assert below and the Directory.Exists call
			// refer to "directoryPath", "shouldExist" and "directoryExists" by these exact
			// strings, so they must change together.
			yield return new CodeVariableDeclarationStatement(typeof(string), "directoryPath", this.GetParameterExpression(() => this.TargetDirectoryPath));
			// The expectation is baked in as a literal; unlike the path, it is not a
			// parameterizable property.
			yield return new CodeVariableDeclarationStatement(typeof(bool), "shouldExist", new CodePrimitiveExpression(this.Exists));
			// ExistenceKey doubles as the generated method name, so the emitted code calls
			// Directory.Exists(directoryPath); renaming the "Exists" option key would break the
			// generated call.
			yield return new CodeVariableDeclarationStatement(typeof(bool), "directoryExists", new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Directory)), ExistenceKey, new CodeVariableReferenceExpression("directoryPath")));

			// The failure message is built once here, when the code is produced, so it shows the
			// configured path and expectation rather than any value resolved when the test runs.
			var cultureInfo = CultureInfo.CurrentCulture;
			var message = string.Format(
				cultureInfo,
				this.Exists
					? Properties.Strings.DirectoryExistenceAssertion_CreateStatements_Expected_directory_at_path___0___to_exist
					: Properties.Strings.DirectoryExistenceAssertion_CreateStatements_Expected_directory_at_path___0___to_not_exist,
				this.TargetDirectoryPath
				);

			// The emitter compares the expected flag with the observed flag; each statement it
			// returns is passed through in order after the three declarations it relies on.
			foreach (var statement in container.GenerationTarget.AssertEmitter.Equal(
				this.UniqueId,
				this.Name,
				Properties.Strings.DirectoryExistenceAssertion_CreateStatements_Directory_Exists,
				new CodeVariableReferenceExpression("shouldExist"),
				new CodeVariableReferenceExpression("directoryExists"),
				message))
			{
				yield return statement;
			}
		}

		/// <summary>
		/// Verifies with the parameter provider whether the provided parameters for this assertion are valid.
		/// </summary>
		/// <param name="parameterProvider">The parameter provider.</param>
		/// <returns>Whether the parameters are valid and messages about why, if applicable.</returns>
		protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
		{
			// Validation reads the path through the parameter provider, so a parameterized value
			// is checked as resolved rather than the raw stored option; null, empty or
			// whitespace-only paths all fail.
			var result = ValidationResultFactory.Create(errors =>
			{
				if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.TargetDirectoryPath)))
				{
					errors.Add(Properties.Strings.DirectoryExistenceAssertion_ValidateParameters_No_target_folder_path_provided);
				}
			});
			return result;
		}

		/// <summary>
		/// Gets a list of property names that can have associated parameterized values.
		/// </summary>
		/// <value>
		/// The parameterizable property names.
		/// </value>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			// Only the path can take a parameterized value; this must name the same property that
			// CreateStatements and ValidateParameters resolve through GetParameterExpression.
			get { yield return PropertyHelper.GetPropertyName(() => this.TargetDirectoryPath); }
		}

		/// <summary>
		/// Gets a list of the ids of assets that this assertion references in its generated code.
		/// </summary>
		/// <returns>Unique Ids of assets used in code.</returns>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			// The generated code references no assets, so there is nothing to report.
			yield break;
		}

		/// <summary>
		/// Gets a list of string resource keys representing the datapoints that are going to be inspected in the hosting environment.
		/// </summary>
		/// <value>
		/// The inspected resource keys.
		/// </value>
		public override IEnumerable<string> InspectedResourceKeys
		{
			// No resource keys are inspected; the check touches only the file system at the given
			// path.
			get { yield break; }
		}

		/// <summary>
		/// Gets an enumeration of Id/Type pair representing named value EMITTED by this assert.
		/// </summary>
		public override IEnumerable<ITestAssertValue> EmittedAssertValues
		{
			// Declares the single Boolean value this assertion emits, matching the bool comparison
			// produced by CreateStatements.
			get { yield return new TestAssertValue(Properties.Strings.DirectoryExistenceAssertion_EmittedAssertValues_Boolean, typeof(bool), this); }
		}
	}
}
