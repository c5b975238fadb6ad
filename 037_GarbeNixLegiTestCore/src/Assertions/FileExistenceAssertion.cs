using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Properties;
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq.Expressions;

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    /// An assertion that checks to see whether or not a file exists
    /// </summary>
    public class FileExistenceAssertion : TestAssertion
    {
        private const string TargetFilePathKey = "TargetFilePath";
        private const string ExistsKey = "Exists";

        /// <summary>
        /// This id is passed to the base class as the assertion type id; changing it would make the
        /// type unrecognizable to anything keyed on it.
        /// </summary>
        private static readonly Guid UniqueAssertionTypeId = new Guid("fff6a34d-d148-4bfc-ba4a-f4e1794edf81");
        private static readonly string GroupName = Strings.FileExistenceAssertion_FileExistenceAssertionName_File_Existence_Assertion;

        private static IOptionGroup CreateParameters()
        {
            var group = new OptionGroup("FileExistenceAssertion", GroupName, Strings.FileExistenceAssertion_CreateParameters_Asserts_whether_or_not_a_file_exists);
            // The path defaults to empty, so a freshly created assertion fails validation until a
            // path is set.
            group.Add(new FileOption(TargetFilePathKey, Strings.FileExistenceAssertion_CreateParameters_Target_File_Path, Strings.FileExistenceAssertion_CreateParameters_The_location_of_the_file_in_question, string.Empty, false));
            // Existence is the default expectation.
            group.Add(new BoolOption(ExistsKey, Strings.FileExistenceAssertion_CreateParameters_Exists, Strings.FileExistenceAssertion_CreateParameters_Whether_the_file_is_expected_to_exist_or_not, true));
            return group;
        }

        /// <summary>
        /// Instantiates a new <see cref="FileExistenceAssertion"/>
        /// </summary>
        public FileExistenceAssertion()
            : base(UniqueAssertionTypeId, CreateParameters())
        {
            Name = GroupName;
            TestCategory = FileTestCategory.Instance;
            IconGeometry = @"M79.460998,93.546997 C83.748001,93.546997 86.529999,96.567001 86.607002,100.777 86.607002,104.903 83.748001,108.001 79.460998,108.001 75.250999,108.001 72.392998,104.903 72.392998,100.777 72.392998,96.567001 75.329002,93.546997 79.460998,93.546997 z M80.567001,52.720001 C91.056,52.720001 95.816002,58.521 95.816002,65.111 95.816002,71.151001 92.084,75.123001 89.070999,78.453003 86.127998,81.712997 84.939003,84.808998 85.015999,88.385002 L85.015999,89.815002 74.456001,89.815002 74.377998,87.745003 C74.139,83.696999 75.484001,79.565002 79.059997,75.277 81.601997,72.263 83.664001,69.723 83.664001,67.018997 83.664001,64.237 81.841003,62.415001 77.871002,62.254002 75.250999,62.254002 72.07,63.202999 70.005997,64.639 L67.309997,55.98 C70.167999,54.311001 74.928001,52.720001 80.567001,52.720001 z M45.201,12.579 L45.201,42.556 75.179001,42.556 z M0,0 L50.282001,0 87.491997,37.223999 87.491997,43.416 C85.375999,42.969002 83.072998,42.720001 80.567001,42.720001 73.972999,42.720001 67.305,44.403999 62.27,47.342999 L55.396,51.353001 60.459,67.611 64.502998,80.649002 65.264999,80.119003 C64.532997,82.758003 64.238998,85.459999 64.389,88.213997 L64.541,92.282997 C63.719002,93.778 63.116001,95.418999 62.761001,97.161003 L0,97.161003 z";
        }

        /// <summary>
        /// The file path of the target of the assertion
        /// </summary>
        public string TargetFilePath
        {
            get
            {
                return this.CreationParameters.StringOptions[TargetFilePathKey];
            }
            set { CreationParameters.StringOptions[TargetFilePathKey] = value; }
        }

        /// <summary>
        /// Whether or not the file should exist
        /// </summary>
        public bool Exists
        {
            get { return CreationParameters.BoolOptions[ExistsKey]; }
            set { CreationParameters.BoolOptions[ExistsKey] = value; }
        }

        /// <summary>
        /// Creates <see cref="CodeStatement"/>s used for validating the test with
        /// </summary>
        /// <param name="container">The container for creating statements with</param>
        /// <param name="context">The context of what's being generated</param>
        /// <returns>An enumerator of <see cref="CodeStatement"/>s</returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The variable names declared here are referenced again by name below, so they must
            // stay in step with the expressions built later.
            yield return new CodeVariableDeclarationStatement(typeof(string), "filePath", GetParameterExpression(() => TargetFilePath));

            // Unlike the path, the expectation is baked in as a literal, which matches
            // ParameterizablePropertyNames listing only TargetFilePath.
            yield return new CodeVariableDeclarationStatement(typeof(bool), "shouldExist", new CodePrimitiveExpression(Exists));

            // The method name passed to File is ExistsKey, so this relies on the option key
            // "Exists" matching File.Exists; renaming the key would emit a call to a nonexistent
            // method.
            yield return new CodeVariableDeclarationStatement(
                    typeof(bool),
                    "fileExists",
                    new CodeMethodInvokeExpression(
                        new CodeTypeReferenceExpression(typeof(File)),
                        ExistsKey,
                        new CodeVariableReferenceExpression("filePath")));

            // The message is built now from the design-time TargetFilePath and Exists values,
            // while filePath in the emitted code comes from GetParameterExpression and may be
            // parameterized, so the reported path can differ from the one actually checked.
            string reasonMessage = string.Format(
                CultureInfo.CurrentCulture,
                (Exists ? Strings.FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___to_exist : Strings.FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___not_to_exist),
                this.TargetFilePath);

            // Expected comes first and actual second, so a failure reads as shouldExist versus
            // fileExists; swapping them would invert the report.
            var statements = container.GenerationTarget.AssertEmitter.Equal(
                UniqueId,
                Name,
                Strings.FileExistenceAssertion_CreateStatements_File_Exists,
                new CodeVariableReferenceExpression("shouldExist"),
                new CodeVariableReferenceExpression("fileExists"),
                reasonMessage
                );

            // Statements from the emitter are forwarded after the declarations so filePath,
            // shouldExist and fileExists are in scope when the assert runs.
            foreach (var s in statements)
                yield return s;
        }

        /// <summary>
        /// Validates the parameters within the test assertion
        /// </summary>
        /// <param name="parameterProvider">The parameter provider that provides parameters</param>
        /// <returns>An enumerable of validation errors</returns>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            var result = ValidationResultFactory.Create((errors) =>
                {
                    // The path is read through the parameter provider rather than the property, so
                    // a value supplied by parameterization is what gets validated; null, empty or
                    // whitespace-only paths all fail.
                    if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => TargetFilePath)))
                    {
                        errors.Add(Strings.FileExistenceAssertion_ValidateParameters_No_target_file_path_provided);
                    }
                });

            return result;
        }

        /// <summary>
        /// The enumerates names of the parameters available to the object
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only the path is exposed for parameterization; the expected-existence flag stays
                // fixed at design time.
                yield return PropertyHelper.GetPropertyName(() => this.TargetFilePath);
            }
        }

        /// <summary>
        /// Returns all the <see cref="Guid"/>s of Assets used within the object
        /// </summary>
        /// <returns>An enumeration of <see cref="Guid"/></returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // The assertion reads only a file path and uses no assets.
            yield break;
        }

        /// <summary>
        /// The keys to the resources that this inspect during evaluation
        /// </summary>
        public override IEnumerable<string> InspectedResourceKeys
        {
            // No resources are inspected, so this is always empty.
            get { yield break; }
        }

        /// <summary>
        /// Gets the <see cref="TestAssertValue"/>s that may be emitted for tracking all the places where the assert may emit data.
        /// </summary>
        /// <returns>An enumeration of <see cref="TestAssertValue"/>s</returns>
        public override IEnumerable<ITestAssertValue> EmittedAssertValues
        {
            get
            {
                // One boolean value is emitted, matching the single equality assert built in
                // CreateStatements.
                yield return new TestAssertValue(Strings.DirectoryExistenceAssertion_EmittedAssertValues_Boolean, typeof(bool), this);
            }
        }
    }
}
