/*
 * Defines a test assertion that checks a file's text against an expected text, which comes either
 * from a test asset or from a second file on disk. Its settings live in the CreationParameters
 * option dictionaries, under the same string keys that CreateOptions registers. ValidateParameters
 * reports missing choices before generation. CreateStatements then emits CodeDOM statements in a
 * fixed order: declare expectedContent, declare actualContent, and assert that
 * FileHelper.CompareContent returns true for the two. GetUsedAssetUniqueIds reports the asset only
 * while the asset source is selected.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.IO;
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
using GarbeNix.LegiTest.DataComparison.Comparison;
using Strings = GarbeNix.LegiTest.Core.Properties.Strings;

namespace GarbeNix.LegiTest.Core.Assertions
{
    public class FileContentAssertion : TestAssertion
    {
        #region Fields

        /// <summary>
        /// Type identifier set once in the static constructor and handed to the base constructor by
        /// every instance, so all instances share it.
        /// </summary>
        public static readonly Guid UniqueAssertionTypeId;

        /// <summary>
        /// Resource text used as the initial Name of each new instance; it is static but not
        /// readonly.
        /// </summary>
        internal static string DefaultName = Strings.FileContentAssertion_DefaultName_File_Content_Comparison;

        #endregion

        static FileContentAssertion()
        {
            UniqueAssertionTypeId = new Guid("F55522E6-58F3-4E4C-8762-DAB08F2B4749");
        }

        #region Constructors

        public FileContentAssertion()
            : base(UniqueAssertionTypeId, CreateOptions())
        {
            Name = DefaultName;
            TestCategory = FileTestCategory.Instance;
            // Path markup for the assertion's icon, split across concatenated literals only for
            // line length.
            IconGeometry = "M9.3329999,8.8629999 C9.1199999,8.8629998 8.9189999,8.9449998 8.7679999,9.0979997 8.4549999,9.4089997 8.4539999,9.9169998 8.7659999,10.229 8.9179999,10.382 9.1199999,10.465 9.3329999,10.465 9.5479999," +
                           "10.465 9.7509999,10.381 9.9009998,10.231 10.052,10.079 10.135,9.8779998 10.135,9.6629999 10.135,9.4499998 10.052,9.2489998 9.8989999,9.0959997 9.75,8.9459997 9.55,8.8619998 9." +
                           "3329999,8.8629999 z M9.3277497,7.2859998 C9.9364998,7.2857498 10.5455,7.5179998 11.01,7.9829999 11.74,8.7139997 11.887,9.7949998 11.471,10.678 11.521,10.706 11.538,10.724 11." +
                           "562,10.747 11.573,10.759 13.152,12.337 13.489,12.676 13.758,12.944 13.68,13.431 13.393,13.721 L13.389,13.724 C13.101,14.011 12.616,14.091 12.41,13.884 12.019,13.492 10." +
                           "472,11.943 10.417,11.891 10.395,11.868 10.377,11.853 10.352,11.804 9.4669998,12.226 8.3779999,12.08 7.6469998,11.348 6.7169999,10.418 6.7179999,8.9119998 7.6469998,7." +
                           "9839998 8.1104999,7.5189998 8.7189999,7.2862498 9.3277497,7.2859998 z M0,0 L6.3779998,0 11.098,4.7229998 11.098,6.5009998 C10.612,6.2279998 10.072,6.0689998 9." +
                           "5039999,6.0419999 L9.5039999,5.3819997 5.7159998,5.3819997 5.7159998,1.5949998 1.5939999,1.5949998 1.5939999,10.734 5.8649999,10.734 C6.0369999,11.295 6.3279999,11.813 6." +
                           "755,12.24 6.7879999,12.273 6.8279999,12.296 6.8629999,12.328 L0,12.328 z";
        }

        #endregion

        #region Options

        /// <summary>
        /// Builds a group of seven options whose keys must match the ones the properties below use.
        /// The defaults are an empty target and comparison file, the TestAsset source, and all
        /// three comparison flags false.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            var options = new OptionGroup("FileContentComparison", Strings.FileContentAssertion_CreateOptions_Compare_file_content,
                                          Strings.FileContentAssertion_CreateOptions_Compare_the_contents_of_a_file_against_an_expected_result);
            options.Add(new FileOption("Target", Strings.FileContentAssertion_CreateOptions_Target,
                                       Strings.FileContentAssertion_CreateOptions_The_name_of_the_file_to_check, string.Empty, false));

            // The asset picker only offers assets from the CoreAssetGroups.TextFiles group.
            options.Add(new TestAssetPickerOption("FileContentAssetUniqueId", Strings.FileContentAssertion_CreateOptions_File_content_asset,
                                                  Strings.FileContentAssertion_CreateOptions_The_asset_containing_the_content_of_the_expected_result__if_using_a_test_asset_source_,
                                                  new[] { CoreAssetGroups.TextFiles }));

            // Because TestAsset is the default, a new assertion needs an asset until the source is
            // switched to a file.
            options.Add(new EnumOption<ComparableFileSource>("ComparableFileSource", Strings.FileContentAssertion_CreateOptions_Comparable_file_source,
                                                             Strings.FileContentAssertion_CreateOptions_Whether_to_use_a_file_on_disk_or_a_test_asset_to_compare_against_, ComparableFileSource.TestAsset));

            options.Add(new FileOption("ComparisonFile", Strings.FileContentAssertion_CreateOptions_Comparison_file,
                                       Strings.FileContentAssertion_CreateOptions_The_name_of_the_file_to_compare_with__if_using_a_file_source_, string.Empty, false));

            options.Add(new BoolOption("IgnoreCase", Strings.FileContentAssertion_CreateOptions_Ignore_case,
                                       Strings.FileContentAssertion_CreateOptions_True_if_a_case_insensitive_comparison_should_be_used, false));

            options.Add(new BoolOption("IgnoreLineEndings", Strings.FileContentAssertion_CreateOptions_Ignore_line_endings,
                Strings.FileContentAssertion_CreateOptions_True_if_line_ending_style__CR_LF__CR__LF__should_be_ignored, false));

            options.Add(new BoolOption("TrimSpaces", Strings.FileContentAssertion_CreateOptions_Trim_spaces,
                                       Strings.FileContentAssertion_CreateOptions_True_if_spaces_on_the_end_of_the_file_should_be_ignored, false));
            return options;
        }

        /// <summary>
        /// Lists the five properties that may be supplied as parameters. FileContentAssetUniqueId
        /// and ComparableFileSource are absent, so they stay fixed at design time. Taking names
        /// from lambdas keeps them in step with property renames.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => ComparisonFile);
                yield return PropertyHelper.GetPropertyName(() => Target);
                yield return PropertyHelper.GetPropertyName(() => IgnoreCase);
                yield return PropertyHelper.GetPropertyName(() => IgnoreLineEndings);
                yield return PropertyHelper.GetPropertyName(() => TrimSpaces);
            }
        }

        /// <summary>
        /// Target and ComparisonFile are read through the parameter provider, so a parameterized
        /// value counts as set. The asset id and source are read straight from the stored options.
        /// </summary>
        protected override IValidationResult ValidateParameters(GarbeNix.LegiTest.Contracts.Core.IParameterProvider parameterProvider)
        {
            var results = ValidationResultFactory.Create(errors =>
            {
                // A target that is empty or only whitespace counts as not selected.
                if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => Target)))
                    errors.Add(Strings.FileContentAssertion_ValidateParameters_No_target_selected);
                if (ComparableFileSource == ComparableFileSource.TestAsset)
                {
                    // Guid.Empty means no asset was picked, which is reported differently from a
                    // picked asset that can no longer be found.
                    if (FileContentAssetUniqueId == Guid.Empty)
                        errors.Add(Strings.FileContentAssertion_ValidateParameters_No_text_file_asset_selected);
                    else if (this.GetAsset(FileContentAssetUniqueId) == null)
                        errors.Add(Strings.FileContentAssertion_ValidateParameters_Text_file_asset_selected_could_not_be_found);
                }
                else if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => ComparisonFile)))
                {
                    errors.Add(Strings.FileContentAssertion_ValidateParameters_No_comparison_file_selected);
                }
            });
            return results;
        }

        /// <summary>
        /// Each property below reads and writes CreationParameters under the key registered in
        /// CreateOptions; changing a key on only one side breaks the lookup.
        /// </summary>
        public string Target
        {
            get { return CreationParameters.StringOptions["Target"]; }
            set { CreationParameters.StringOptions["Target"] = value; }
        }

        public string ComparisonFile
        {
            get { return CreationParameters.StringOptions["ComparisonFile"]; }
            set { CreationParameters.StringOptions["ComparisonFile"] = value; }
        }

        public Guid FileContentAssetUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()["FileContentAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["FileContentAssetUniqueId"] = value; }
        }

        public ComparableFileSource ComparableFileSource
        {
            get { return CreationParameters.EnumOptions<ComparableFileSource>()["ComparableFileSource"]; }
            set { CreationParameters.EnumOptions<ComparableFileSource>()["ComparableFileSource"] = value; }
        }

        #region Comparison settings

        public bool IgnoreCase
        {
            get { return CreationParameters.BoolOptions["IgnoreCase"]; }
            set { CreationParameters.BoolOptions["IgnoreCase"] = value; }
        }

        public bool IgnoreLineEndings
        {
            get { return CreationParameters.BoolOptions["IgnoreLineEndings"]; }
            set { CreationParameters.BoolOptions["IgnoreLineEndings"] = value; }
        }

        public bool TrimSpaces
        {
            get { return CreationParameters.BoolOptions["TrimSpaces"]; }
            set { CreationParameters.BoolOptions["TrimSpaces"] = value; }
        }

        #endregion

        #endregion

        /// <summary>
        /// This is an iterator, so nothing runs until the result is enumerated. The missing-asset
        /// exception is therefore thrown during enumeration, not when the method is called. Both
        /// branches must leave a generated variable named exactly expectedContent, because the
        /// later statements refer to it by that name.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            var fileHelperType = new CodeTypeReferenceExpression(typeof(FileHelper));
            var fileType = new CodeTypeReferenceExpression(typeof(System.IO.File));
            // Registers the assembly that contains ValueComparerFactory with the container before
            // any statement is yielded.
            container.AddAssemblyReferenceFor(typeof(ValueComparerFactory));

            string messageFormat;
            string expectedSourceName;
            if (ComparableFileSource == ComparableFileSource.TestAsset)
            {
                // The asset is resolved from the container. A null result means the suite does not
                // contain it, and generation stops with the id in the message.
                var contentAsset = container.GetAsset(FileContentAssetUniqueId);
                if (contentAsset == null)
                    throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture,
                        Strings.FileContentAssertion_CreateStatements_Cannot_create_file_create_action_for_file_content_asset_not_contained_in_the_test_suite______0___, FileContentAssetUniqueId));
                // The asset emits its own statements to fill the generated variable
                // expectedContent.
                foreach (var statement in contentAsset.ReadToVariable("expectedContent"))
                    yield return statement;
                messageFormat = Strings.FileContentAssertion_CreateStatements_Expected_file_content_from_asset___0___did_not_match_actual_content_of_file___1__;
                expectedSourceName = contentAsset.Name;
            }
            else
            {
                // The generated code calls File.ReadAllText on the ComparisonFile parameter
                // expression, so the file is read when the test runs, not during generation.
                yield return new CodeVariableDeclarationStatement(typeof(string), "expectedContent", new CodeMethodInvokeExpression(fileType, "ReadAllText", this.GetParameterExpression(() => ComparisonFile)));
                messageFormat = Strings.FileContentAssertion_CreateStatements_Expected_file_content_from_file___0___did_not_match_actual_content_of_file___1__;
                // The failure message names the stored ComparisonFile value, not any value a
                // parameter supplies at run time.
                expectedSourceName = ComparisonFile;
            }

            // The actual file is read as one whole string, after expectedContent has been
            // declared.
            yield return new CodeVariableDeclarationStatement(typeof(string), "actualContent", new CodeMethodInvokeExpression(fileType, "ReadAllText", this.GetParameterExpression(() => Target)));

            var expectedContent = new CodeVariableReferenceExpression("expectedContent");
            var actualContent = new CodeVariableReferenceExpression("actualContent");
            // The argument order is expected, actual, IgnoreCase, TrimSpaces, IgnoreLineEndings.
            // This differs from the option order, so any change must follow the CompareContent
            // signature and not the option list.
            var testComparison = new CodeMethodInvokeExpression(fileHelperType, "CompareContent", expectedContent, actualContent,
                                                                this.GetParameterExpression(() => IgnoreCase),
                                                                this.GetParameterExpression(() => TrimSpaces),
                                                                this.GetParameterExpression(() => IgnoreLineEndings));

            // The message is formatted at generation time with the current culture, with {0} as
            // the source name and {1} as the stored Target. For example, an asset named
            // Expected.txt and the target out.txt yield a message naming those two, whatever the
            // parameters resolve to later.
            foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.FileContentAssertion_CreateStatements_File_Content, testComparison, (CodeReferenceExpression)expectedContent, (CodeReferenceExpression)actualContent,
                string.Format(CultureInfo.CurrentCulture, messageFormat, expectedSourceName, Target)))
            {
                yield return statement;
            }
        }

        /// <summary>
        /// Under the file source nothing is yielded, so the chosen asset is not reported as used
        /// even if FileContentAssetUniqueId still holds an id.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            if (ComparableFileSource == ComparableFileSource.TestAsset)
                yield return FileContentAssetUniqueId;
        }

        /// <summary>
        /// This assertion reports no resource keys.
        /// </summary>
        public override IEnumerable<string> InspectedResourceKeys
        {
            get
            {
                yield break;
            }
        }

        /// <summary>
        /// Exposes a single string-typed assert value, labelled as file content, that belongs to
        /// this assertion.
        /// </summary>
        public override IEnumerable<ITestAssertValue> EmittedAssertValues
        {
            get
            {
                yield return new TestAssertValue(Strings.FileContentAssertion_EmittedAssertValues_File_content, typeof(string), this);
                yield break;
            }
        }
    }
}
