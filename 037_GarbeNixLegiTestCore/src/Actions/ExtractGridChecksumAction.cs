/*
 * Defines a test step that, during code generation, reads an existing grid resource and stores its
 * checksum as a new resource. CreateOptions builds the option group passed to the base
 * constructor. The two key properties read and write those options through CreationParameters
 * under the same key constants. CreateStatements emits the generated code, ValidateParameters
 * checks the target key, and GeneratedTestResources announces the Int64 resource that the
 * generated code stores.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class ExtractGridChecksumAction : TestStepAction
    {
        internal const String ActionName = "Extract Grid Checksum";

        /// <summary>
        /// Passed to the base constructor as the action's type id; because it is a fixed GUID,
        /// every instance reports the same id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("85d9a1cf-d80e-4903-b7df-c098d39528dd");

        /// <summary>
        /// The property accessors below look options up by these same strings, so CreateOptions and
        /// the accessors must use identical keys.
        /// </summary>
        private const String GridResourceKeyOptionKey = "GridResourceKey";
        private const String TargetResourceKeyOptionKey = "TargetResourceKey";

        public ExtractGridChecksumAction()
            : base(UniqueActionTypeId, CreateOptions())
        {
            Name = ActionName;
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry = "M53.890999,89.937002 C52.803999,89.937002 52.256999,90.644001 52.256999,92.047001 L52.256999,99.796002 C52.256999,101.198 52.803999,101.906 53.890999,101.906 54.993999,101.906 55.546,101.198 55.546,99.796002 L55.546,92.047001 C55.546,90.644001 54.993999,89.937002 53.890999,89.937002 z M70.266998,84.427001 L76.789999,84.427001 76.789999,107.427 70.266998,107.427 z M53.890999,83.858002 C56.417999,83.858002 58.415999,84.711002 59.888999,86.413002 61.359999,88.122002 62.094999,90.451002 62.094999,93.397 L62.094999,98.446001 C62.094999,101.392 61.359999,103.721 59.888999,105.435 58.415999,107.149 56.417999,107.999 53.890999,107.999 51.362999,107.999 49.367999,107.149 47.900999,105.435 46.439999,103.721 45.702999,101.392 45.702999,98.446001 L45.702999,93.397 C45.702999,90.451002 46.439999,88.122002 47.900999,86.413002 49.367999,84.711002 51.362999,83.858002 53.890999,83.858002 z M68.57,61.214003 C67.470999,61.214003 66.931,61.910002 66.931,63.321001 L66.931,71.070003 C66.931,72.472002 67.470999,73.172002 68.57,73.172002 69.657,73.172002 70.219,72.472002 70.219,71.070003 L70.219,63.321001 C70.219,61.910002 69.657,61.214003 68.57,61.214003 z M45.716999,55.709002 L52.236001,55.709002 52.236001,78.707001 45.716999,78.707001 z M68.57,55.135002 C71.091999,55.135002 73.099998,55.982002 74.568998,57.690002 76.039999,59.399002 76.773998,61.720001 76.773998,64.663002 L76.773998,69.721003 C76.773998,72.664001 76.039999,74.988002 74.568998,76.693002 73.099998,78.413002 71.091999,79.274002 68.57,79.274002 66.035999,79.274002 64.043999,78.413002 62.571999,76.693002 61.114999,74.988002 60.381999,72.664001 60.381999,69.721003 L60.381999,64.663002 C60.381999,61.720001 61.114999,59.399002 62.571999,57.690002 64.043999,55.982002 66.035999,55.135002 68.57,55.135002 z M56.564999,9.2590027 L8.4469986,13.709999 8.4469986,31.046001 56.564999,29.934002 z M65.011999,0 L65.011999,48.524002 C62.865,49.002003 60.921,49.916 59.235999,51.254002 L59.235999,48.710003 56.564999,48.710003 56.564999,39.444 8.4469986,39.802002 8.4469986,55.108002 38.717999,56.280003 38.717999,65.442001 8.4469986,63.806002 8.4469986,80.844002 38.717999,84.590002 38.717999,85.708001 40.185999,85.708001 C39.239999,87.878002 38.753999,90.348001 38.717999,93.080002 L0,88.278003 0,6.0019989 z";
        }

        /// <summary>
        /// Static because it runs as an argument of the base constructor call, before the instance
        /// exists. The group holds the grid source option and the target key option.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            var group = new OptionGroup("ExtractGridChecksum", Properties.Strings.ExtractGridChecksumAction_CreateOptions_Extract_Grid_Checksum,
                                        Properties.Strings.ExtractGridChecksumAction_CreateOptions_Calculate_a_checksum_for_an_existing_grid);
            // Restricts this option by the full type name of IGrid, the same type the generated
            // code casts the resource to.
            group.Add(new TestResourceOption(GridResourceKeyOptionKey, Properties.Strings.ExtractGridChecksumAction_CreateOptions_Grid_Resource,
                                             Properties.Strings.ExtractGridChecksumAction_CreateOptions_The_grid_resource_from_which_to_extract_a_checksum,
                                             new[] { typeof(IGrid).FullName }));
            group.Add(new GeneratedResourceKeyOption(TargetResourceKeyOptionKey,
                                                     Properties.Strings.ExtractGridChecksumAction_CreateOptions_Target_Resource_Key,
                                                     Properties.Strings.ExtractGridChecksumAction_CreateOptions_The_key_to_give_to_the_extracted_checksum_value));
            return group;
        }

        public String GridResourceKey
        {
            // Both accessors use the ComposedOptions<string> collection, whereas TargetResourceKey
            // goes through StringOptions.
            get { return CreationParameters.ComposedOptions<string>()[GridResourceKeyOptionKey]; }
            set { CreationParameters.ComposedOptions<string>()[GridResourceKeyOptionKey] = value; }
        }

        public String TargetResourceKey
        {
            get { return CreationParameters.StringOptions[TargetResourceKeyOptionKey]; }
            set { CreationParameters.StringOptions[TargetResourceKeyOptionKey] = value; }
        }

        /// <summary>
        /// Because this is an iterator, the null checks run only when the caller starts
        /// enumerating, not when the method is called. Example: with grid key G and target key T,
        /// it yields a statement that fetches G as IGrid into a local named grid, then a statement
        /// that stores grid.GetChecksum() under T.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // The local name "grid" must match the variable referenced in the next statement,
            // which invokes GetChecksum on it.
            yield return context.TestResources.GetAsType(GridResourceKey, typeof(IGrid), "grid");
            yield return context.TestResources.Store(TargetResourceKey,
                                                     new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("grid"), "GetChecksum"));
        }

        /// <summary>
        /// Adds an error only when TargetResourceKey is null, empty or whitespace.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
                {
                    if (String.IsNullOrWhiteSpace(TargetResourceKey))
                    {
                        errors.Add(Properties.Strings.ExtractGridChecksumAction_ValidateParameters_No_target_grid_resource_selected);
                    }
                });
        }

        /// <summary>
        /// Yields an empty sequence, so this action reports no asset ids.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Each enumeration yields one new TestResource owned by this action. It is keyed by
        /// TargetResourceKey, typed System.Int64 and has the display name "Grid Checksum".
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                yield return new TestResource(this, TargetResourceKey, typeof(Int64).FullName, "Grid Checksum");
            }
        }
    }
}
