/*
 * Defines a base for test steps that copy or move a directory and emit CodeDOM statements to do so
 * in generated test code. Subclasses choose copy or move through OperationType. The constructor
 * builds an option group whose keys the Source, Target, Overwrite and Strict accessors then read
 * by name. ValidateParameters checks the resolved path values. CreateStatements turns the current
 * settings into Directory calls, wrapping them in existence checks where needed.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.IO;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
	public abstract class DirectoryCopyMoveAction : TestStepAction
	{
		protected DirectoryCopyMoveAction(Guid uniqueActionTypeId, string title, string description) : base(uniqueActionTypeId, CreateOptionGroup(title, description))
		{
			TestCategory = DirectoryTestCategory.Instance;
		}

		/// <summary>
		/// The option keys must match the strings used by the property accessors below, or those
		/// lookups fail. Both folders default to empty, Overwrite to false and Strict to true.
		/// </summary>
		private static IOptionGroup CreateOptionGroup(string title, string description)
		{
			var result = new OptionGroup("DirectoryCopyMove", title, description);
			result.Add(new FolderOption("Source", "Source", "The name of the source directory", string.Empty, false));
			result.Add(new FolderOption("Target", "Target", "The name of the destination directory", string.Empty, false));
			result.Add(new BoolOption("Overwrite", "Overwrite", "True if any existing destination folder should be overwritten.", false));
			result.Add(new BoolOption("Strict", "Strict", "True if the test should fail if the source is not present.", true));
			return result;
		}

		protected abstract CopyMoveMode OperationType { get; }

		/// <summary>
		/// Only Source and Target are listed, so only the paths can come from parameters. Overwrite
		/// and Strict are read when the code is generated and fixed as literals or branch choices.
		/// </summary>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				yield return PropertyHelper.GetPropertyName(() => Source);
				yield return PropertyHelper.GetPropertyName(() => Target);
			}
		}

		protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
		{
			var result = ValidationResultFactory.Create(errors =>
			{
				var source = parameterProvider.GetTypedParameter<string>(UniqueId, () => Source);
				var target = parameterProvider.GetTypedParameter<string>(UniqueId, () => Target);

				if (string.IsNullOrWhiteSpace(source))
				{
					errors.Add("No source selected");
				}

				if (string.IsNullOrWhiteSpace(target))
				{
					errors.Add("No target selected");
				}

				// The comparison ignores case, so "C:\Data" and "c:\data" are reported as the
				// same. Two blank values also match, which adds this error next to both "not
				// selected" errors.
				if (string.Equals(source, target, StringComparison.OrdinalIgnoreCase))
				{
					errors.Add("The source and target are the same");
				}
			});

			return result;
		}

		public string Source
		{
			get => CreationParameters.StringOptions["Source"];
			set => CreationParameters.StringOptions["Source"] = value;
		}

		public string Target
		{
			get => CreationParameters.StringOptions["Target"];
			set => CreationParameters.StringOptions["Target"] = value;
		}

		public bool Overwrite
		{
			get => CreationParameters.BoolOptions["Overwrite"];
			set => CreationParameters.BoolOptions["Overwrite"] = value;
		}

		public bool Strict
		{
			get => CreationParameters.BoolOptions["Strict"];
			set => CreationParameters.BoolOptions["Strict"] = value;
		}

		public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			if(container == null) throw new ArgumentNullException(nameof(container));
			if (context == null) throw new ArgumentNullException(nameof(context));

			// These Exists calls are expressions evaluated when the generated test runs, not at
			// generation time.
			var ioRef = new CodeTypeReferenceExpression(typeof(System.IO.Directory));
			var sourceStringExpression = GetParameterExpression(() => Source);
			var targetStringExpression = GetParameterExpression(() => Target);

			var sourceExists = new CodeMethodInvokeExpression(ioRef, "Exists", sourceStringExpression);
			var targetExists = new CodeMethodInvokeExpression(ioRef, "Exists", targetStringExpression);

			if (OperationType == CopyMoveMode.Copy)
			{
				var statementExpression = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(DirectoryHelper)), "Copy", sourceStringExpression, targetStringExpression, new CodePrimitiveExpression(Overwrite));
				var statement = new CodeExpressionStatement(statementExpression);
				// In strict mode the call is left unguarded, so a missing source makes the
				// generated test throw. Otherwise the call is skipped when the source is absent.
				if (Strict)
				{
					yield return statement;
				}
				else
				{
					yield return new CodeConditionStatement(sourceExists, statement);
				}
			}
			else
			{
				// For an overwriting move, an existing target is renamed with ".deletable"
				// appended and then deleted recursively. For example, "out" becomes
				// "out.deletable". In non-strict mode this only happens when the source also
				// exists, so the target is not removed when nothing will replace it.
				var setAsideDestination = new CodeMethodInvokeExpression(ioRef, "Move", targetStringExpression, new CodeBinaryOperatorExpression(targetStringExpression, CodeBinaryOperatorType.Add, new CodePrimitiveExpression(".deletable")));
				var deleteSetAside = new CodeMethodInvokeExpression(ioRef, "Delete", new CodeBinaryOperatorExpression(targetStringExpression, CodeBinaryOperatorType.Add, new CodePrimitiveExpression(".deletable")), new CodePrimitiveExpression(true));
				var directoryMove = new CodeMethodInvokeExpression(ioRef, "Move", sourceStringExpression, targetStringExpression);

				if (Overwrite)
				{
					yield return new CodeConditionStatement(Strict ? (CodeExpression)targetExists : new CodeBinaryOperatorExpression(sourceExists, CodeBinaryOperatorType.BooleanAnd, targetExists), new CodeExpressionStatement(setAsideDestination), new CodeExpressionStatement(deleteSetAside));
				}


				// The move comes after the overwrite block, because Directory.Move fails when the
				// destination already exists.
				if (Strict)
				{
					yield return new CodeExpressionStatement(directoryMove);
				}
				else
				{
					yield return new CodeConditionStatement(sourceExists, new CodeExpressionStatement(directoryMove));
				}
			}
		}


		/// <summary>
		/// The step refers only to paths, so it reports no assets and produces no test resources.
		/// </summary>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			yield break;
		}

		public override IEnumerable<ITestResource> GeneratedTestResources
		{
			get { yield break; }
		}
	}
}
