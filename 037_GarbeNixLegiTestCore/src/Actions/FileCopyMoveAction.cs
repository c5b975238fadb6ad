/*
 * Builds a test step that emits CodeDOM statements calling System.IO.File, so the generated test
 * copies or moves the file at run time rather than this class doing it. A subclass picks copy or
 * move through OperationType. The four options are created in an option group passed to the base
 * constructor, and the properties read and write them through the CreationParameters dictionaries
 * by the same keys. ValidateParameters checks the resolved source and target. CreateStatements
 * turns Strict and Overwrite into guards around the emitted calls.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq.Expressions;

using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Core.Categories;

using File = System.IO.File;

namespace GarbeNix.LegiTest.Core.Actions
{
    public abstract class FileCopyMoveAction : TestStepAction
    {
        /// <summary>
        /// Copy selects the copy branch in CreateStatements; any other value takes the move branch.
        /// </summary>
        protected abstract CopyMoveMode OperationType { get; }

        protected FileCopyMoveAction(Guid uniqueActionTypeId, string title, string description)
            : base(uniqueActionTypeId, MakeOptionGroup(title, description))
        {
            this.TestCategory = FileTestCategory.Instance;
        }

        /// <summary>
        /// Static because it runs in the base constructor's argument list, before the instance
        /// exists; the option keys here must match the literal keys used by the properties below.
        /// </summary>
        private static IOptionGroup MakeOptionGroup(string title, string description)
        {
            OptionGroup result = new OptionGroup("FileCopyMove", title, description);

            result.Add(new FileOption("Source",    "Source",    "The name of the source file",                      String.Empty, false));
            result.Add(new FileOption("Target",    "Target",    "The name of the destination file",                 String.Empty, false));
            result.Add(new BoolOption("Overwrite", "Overwrite", "True if any existing destination file should be overwritten.", false));
            // Defaults: Overwrite off and Strict on, so an unchanged step fails the generated test
            // when the source is missing.
            result.Add(new BoolOption("Strict",    "Strict",    "True if the test should fail if the source is not present.", true));

            return result;
        }

        /// <summary>
        /// Only Source and Target are listed; CreateStatements reads Overwrite and Strict directly,
        /// so those two are fixed into the emitted code's structure.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get { yield return PropertyHelper.GetPropertyName(() => Source); yield return PropertyHelper.GetPropertyName(() => Target); }
        }

        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            IValidationResult result = ValidationResultFactory.Create(errors =>
            {
                string source = parameterProvider.GetTypedParameter(UniqueId, () => Source);
                string target = parameterProvider.GetTypedParameter(UniqueId, () => Target);

                if (String.IsNullOrWhiteSpace(source))
                    errors.Add("No source selected");

                if (String.IsNullOrWhiteSpace(target))
                    errors.Add("No target selected");

                // The comparison ignores case, so "Data.txt" and "data.TXT" are rejected as the
                // same file; two blank values also match, adding this error next to both
                // missing-value errors.
                if (String.Equals(source, target, StringComparison.OrdinalIgnoreCase))
                    errors.Add("The source and target are the same");
            });

            return result;
        }

        public string Source
        {
            get { return this.CreationParameters.StringOptions["Source"]; }
            set { this.CreationParameters.StringOptions["Source"] = value; }
        }

        public string Target
        {
            get { return this.CreationParameters.StringOptions["Target"]; }
            set { this.CreationParameters.StringOptions["Target"] = value; }
        }

        public bool Overwrite
        {
            get { return this.CreationParameters.BoolOptions["Overwrite"]; }
            set { this.CreationParameters.BoolOptions["Overwrite"] = value; }
        }

        public bool Strict
        {
            get { return this.CreationParameters.BoolOptions["Strict"]; }
            set { this.CreationParameters.BoolOptions["Strict"] = value; }
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (context == null)
                throw new ArgumentNullException("context");

            // File is the System.IO.File alias from the using directive, so every emitted call
            // targets the static File methods.
            CodeTypeReferenceExpression fileExpression = new CodeTypeReferenceExpression(typeof(File));
            CodeExpression targetPath  = GetParameterExpression(() => Target);
            CodeExpression sourcePath  = GetParameterExpression(() => Source);
            // These existence checks are plain expressions, emitted only where a guard below uses
            // them.
            CodeMethodInvokeExpression fileExistanceCheck      = new CodeMethodInvokeExpression(fileExpression, "Exists", sourcePath);
            CodeMethodInvokeExpression targetFileExistanceCheck = new CodeMethodInvokeExpression(fileExpression, "Exists", targetPath);
            
            // Strict on emits an unguarded File.Copy, which throws in the generated test if the
            // source is missing; Strict off wraps it in File.Exists(source) so a missing source is
            // skipped.
            if (this.OperationType == CopyMoveMode.Copy)
            {
                // Overwrite is baked in as a literal third argument, so File.Copy itself decides
                // whether an existing target may be replaced.
                CodeMethodInvokeExpression copyCall     = new CodeMethodInvokeExpression(fileExpression, "Copy", sourcePath, targetPath, new CodePrimitiveExpression(this.Overwrite));
                CodeExpressionStatement    invokeExpre  = new CodeExpressionStatement(copyCall);

                if (this.Strict)
                {
                    yield return invokeExpre;
                }
                else
                {
                    yield return new CodeConditionStatement(fileExistanceCheck, invokeExpre);
                }
            }
            else
            {
                // The rename path is concatenated in the generated code; for a target of "out.txt"
                // the existing file becomes "out.txt.deletable".
                CodeExpression targetRenamePath          = new CodeBinaryOperatorExpression(targetPath, CodeBinaryOperatorType.Add, new CodePrimitiveExpression(".deletable"));
                CodeMethodInvokeExpression moveCall1     = new CodeMethodInvokeExpression(fileExpression, "Move", targetPath, targetRenamePath);
                CodeMethodInvokeExpression deleteCall1   = new CodeMethodInvokeExpression(fileExpression, "Delete", targetRenamePath);
                CodeMethodInvokeExpression moveCall2     = new CodeMethodInvokeExpression(fileExpression, "Move", sourcePath, targetPath);

                // With Overwrite off, no clearing step is emitted, so the generated File.Move
                // throws if the target already exists. With Overwrite on, the clearing step runs
                // when the target exists and, with Strict off, only when the source exists too.
                if (this.Overwrite)
                {
                    // Both statements go into the true branch in order, so the existing target is
                    // renamed first and then deleted from its new name, leaving the target path
                    // free for the final move.
                    CodeConditionStatement overwriteBlock = new CodeConditionStatement(this.Strict ? (CodeExpression)targetFileExistanceCheck : new CodeBinaryOperatorExpression(fileExistanceCheck, CodeBinaryOperatorType.BooleanAnd, targetFileExistanceCheck),
                                                                                        new CodeExpressionStatement(moveCall1),
                                                                                        new CodeExpressionStatement(deleteCall1));

                    yield return overwriteBlock;
                }
                
                // The final move is guarded the same way as the copy: unconditional when Strict,
                // otherwise only when the source exists.
                if (this.Strict)
                {
                    yield return new CodeExpressionStatement(moveCall2);
                }
                else
                {
                    yield return new CodeConditionStatement(fileExistanceCheck, new CodeExpressionStatement(moveCall2));
                }
            }
        }

        /// <summary>
        /// The step references no assets, so the enumeration is empty.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// The step produces no extra test resources beyond its statements.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get { yield break; }
        }
    }
}
