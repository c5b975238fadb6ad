using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using System.CodeDom;
using System.Collections.Generic;
using System.IO;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Deletes a file from disk; in strict mode a missing file fails the test.
    /// </summary>
    public class FileDeleteAction : TestStepAction
    {
        public static readonly System.Guid UniqueActionTypeId = new System.Guid("6C0B3E52-8D0E-4C57-9E6B-2F3A1D4B7C91");
        internal const string DisplayName = "File Delete";

        public FileDeleteAction()
            : base(UniqueActionTypeId, GetOptionGroupInstance())
        {
            Name = DisplayName;
            TestCategory = FileTestCategory.Instance;
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => Target);
            }
        }

        public string Target
        {
            get { return CreationParameters.StringOptions["Target"]; }
            set { CreationParameters.StringOptions["Target"] = value; }
        }

        public bool Strict
        {
            get { return CreationParameters.BoolOptions["Strict"]; }
            set { CreationParameters.BoolOptions["Strict"] = value; }
        }

        public override IEnumerable<ITestResource> GeneratedTestResources { get { yield break; } }

        private static IOptionGroup GetOptionGroupInstance()
        {
            var group = new OptionGroup("FileDelete", "File delete", "Delete a file from disk");
            group.Add(new FileOption("Target", "Target", "The name of the file to delete", string.Empty, false));
            group.Add(new BoolOption("Strict", "Strict", "True if the test should fail if the file is not present.", true));
            return group;
        }

        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => Target)))
                {
                    errors.Add("No target selected");
                }
            });
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
            {
                throw new System.ArgumentNullException("container");
            }
            if (context == null)
            {
                throw new System.ArgumentNullException("context");
            }

            var file = new CodeTypeReferenceExpression(typeof(File));
            var target = GetParameterExpression<string>(() => Target);
            var exists = new CodeMethodInvokeExpression(file, "Exists", target);
            var delete = new CodeExpressionStatement(new CodeMethodInvokeExpression(file, "Delete", target));

            yield return new CodeCommentStatement(Strings.FileDeleteAction_CreateStatements_File_Exists);

            if (Strict)
            {
                // File.Delete does not fail on a missing file, so strict mode checks first.
                var message = new CodeMethodInvokeExpression(
                    new CodeTypeReferenceExpression(typeof(string)), "Format",
                    new CodePrimitiveExpression(Strings.FileDeleteAction_File___0___did_not_exist), target);
                yield return new CodeConditionStatement(
                    new CodeBinaryOperatorExpression(exists, CodeBinaryOperatorType.ValueEquality, new CodePrimitiveExpression(false)),
                    new CodeThrowExceptionStatement(new CodeObjectCreateExpression(typeof(FileNotFoundException), message, target)));
                yield return delete;
            }
            else
            {
                yield return new CodeConditionStatement(exists, delete);
            }
        }

        public override IEnumerable<System.Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }
    }
}
