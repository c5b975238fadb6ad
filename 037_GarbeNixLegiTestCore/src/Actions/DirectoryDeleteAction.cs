/*
 * Defines a test step that deletes no directory itself but emits CodeDom statements calling
 * System.IO.Directory.Delete on a target path with a recursive flag. Its three settings sit in an
 * option group built for each instance and are read and written through CreationParameters by
 * string key. CreateStatements takes Target and Recursive as parameter expressions, while Strict
 * is read directly when the statements are generated and decides whether the delete is wrapped in
 * a Directory.Exists check. The step reports no generated test resources and no used assets.
 */
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using System.CodeDom;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class DirectoryDeleteAction : TestStepAction
    {
        /// <summary>
        /// Passed to the base constructor along with the option group; as a static readonly value,
        /// every instance shares it.
        /// </summary>
        public static readonly System.Guid UniqueActionTypeId = new System.Guid("F87A7B34-5FA9-4C93-92BF-F6799A1F5F48");
        internal const string DisplayName = "Directory Delete";

        public DirectoryDeleteAction()
            : base(UniqueActionTypeId, GetOptionGroupInstance())
        {
            Name = DisplayName;
            TestCategory = DirectoryTestCategory.Instance;
            IconGeometry = @"M14,5.1490002 L12.729,11.115 12.579,11.843 4.3039999,14.001 1.8119999,6.5549998 4.1170001,5.9790001 C4.3060002,6.2129998 4.4840002,6.4429998 4.6479998,6.6570001 L3.615,6.9250002 4.5809999,12.675 4.7639999,11.795 5.5640001,8.1110001 6.9780002,7.7490001 7.5240002,6.8130002 z M10.895996,4.2880001 L11.068001,5.0089998 5.7908802,6.362 C5.7698798,6.1209998 5.7388787,5.8600001 5.696878,5.5799999 z M5.5618749,8.7327911E-16 C5.5618749,-1.2444335E-08 5.2618685,0.21699998 5.2058668,0.25799999 5.1478653,0.29899999 3.8958366,1.207 3.0258167,1.9680001 3.1198187,2.0940001 3.2038209,2.2190001 3.2858226,2.348 4.5238514,4.2880001 4.9038596,5.5809999 4.9038596,5.5809999 4.9038596,5.5809999 3.819835,3.8640001 2.6378079,2.6800001 2.5818067,2.622 2.5218053,2.5650001 2.4578037,2.5050001 2.4078026,2.559 2.3638017,2.609 2.3258007,2.655 2.1477966,2.875 1.9377919,3.207" + System.Environment.NewLine + "1.7177872,3.5569999 1.2197756,4.3499999 0.70376367,5.1700001 0.2817542,5.1700001 0.22575278,5.1700001 0.1697515,5.1560001 0.12175036,5.125 0.050748768,5.0830002 0.0097478277,5.007 0.0017475958,4.8979998 -0.042253362,4.3520002 0.74976475,2.977 1.7977889,2.0910001 1.8277894,2.066 1.8577902,2.0409999 1.8877908,2.017 1.3117777,1.533 0.98977024,1.4069999 0.67976297,1.284 0.57976086,1.245 0.48175863,1.207 0.37775624,1.1569999 0.24575323,1.0930001" + System.Environment.NewLine + "0.14975104,0.97799999 0.10374988,0.82399982 0.042748587,0.62199998 0.07674936,0.377 0.14575108,0.25799999 0.23375296,0.099999987 0.38375641,0.017999986 0.57376063,0.017999861 1.0577718,0.017999986 1.7877885,0.53799999 2.6318078,1.484 3.7758339,0.75 5.0718637,0.20499998 5.157866,0.169 5.241868,0.13299999 5.5618749,-1.2444335E-08 5.5618749,8.7327911E-16 z";
        }

        /// <summary>
        /// Only Recursive and Target are listed, which matches CreateStatements reading Strict
        /// directly instead of through GetParameterExpression.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => Recursive);
                yield return PropertyHelper.GetPropertyName(() => Target);
            }
        }

        /// <summary>
        /// The "Target" key must match the FolderOption name registered in GetOptionGroupInstance,
        /// as must the "Recursive" and "Strict" keys below.
        /// </summary>
        public string Target
        {
            get
            {
                return CreationParameters.StringOptions["Target"];
            }
            set
            {
                CreationParameters.StringOptions["Target"] = value;
            }

        }

        public bool Recursive
        {
            get
            {
                return CreationParameters.BoolOptions["Recursive"];
            }
            set
            {
                CreationParameters.BoolOptions["Recursive"] = value;
            }

        }

        /// <summary>
        /// Defaults to true, and then the generated code deletes unconditionally, so a missing
        /// directory is left to Directory.Delete, which throws DirectoryNotFoundException.
        /// </summary>
        public bool Strict
        {
            get
            {
                return CreationParameters.BoolOptions["Strict"];
            }
            set
            {
                CreationParameters.BoolOptions["Strict"] = value;
            }
        }

        public override IEnumerable<ITestResource> GeneratedTestResources { get { yield break; } }

        /// <summary>
        /// Builds a fresh group on each call, so every action starts with an empty target,
        /// non-recursive deletion and strict mode.
        /// </summary>
        private static IOptionGroup GetOptionGroupInstance()
        {
            var group = new OptionGroup("DirectoryDelete", "Directory delete",
                "Delete a directory from disk");

            group.Add(new FolderOption("Target", "Target", "The name of the directory to delete",
                string.Empty, false));
            group.Add(new BoolOption("Recursive", "Recursive", "True if the directory and all sub-directories and files should be deleted", false));
            group.Add(new BoolOption("Strict", "Strict", "True if the test should fail if the directory is not present.", true));
            return group;
        }

        /// <summary>
        /// Checks the target as the parameter provider resolves it for this action's UniqueId
        /// rather than the stored property, so a parameterized value is validated; a null, empty or
        /// whitespace-only result adds the "No target selected" error.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            var result = ValidationResultFactory.Create(errors =>
            {
                if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => Target)))
                {
                    errors.Add("No target selected");
                }

            });

            return result;
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {

            // Because this method is an iterator, these argument checks run only when the caller
            // starts enumerating the statements, not at the call itself.
            if (container == null)
            {
                throw new System.ArgumentNullException("container");
            }
            if (context == null)
            {
                throw new System.ArgumentNullException("context");
            }

            // A type reference makes the generated calls target the static Directory methods
            // rather than an instance.
            var variable = new CodeTypeReferenceExpression(typeof(Directory));

            // Built once and reused, so the Delete and Exists calls test and remove the same path
            // expression.
            var target = GetParameterExpression<string>(() => Target);

            CodeMethodInvokeExpression delete = new CodeMethodInvokeExpression(variable, "Delete", target, GetParameterExpression<bool>(() => Recursive));

            // With Strict false this yields one statement equivalent to if
            // (Directory.Exists(target)) Directory.Delete(target, recursive); with Strict true it
            // yields only the Delete call.
            if (Strict)
            {
                yield return new CodeExpressionStatement(delete);
            }
            else
            {
                CodeMethodInvokeExpression exists = new CodeMethodInvokeExpression(variable, "Exists", target);

                yield return new CodeConditionStatement(exists, new CodeExpressionStatement(delete));
            }

        }

        /// <summary>
        /// The step refers to no assets, so the sequence is always empty.
        /// </summary>
        public override IEnumerable<System.Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }
    }
}
