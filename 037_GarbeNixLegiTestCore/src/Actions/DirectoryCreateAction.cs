/*
 * Gives tests a step that creates a directory, by generating a call to
 * System.IO.Directory.CreateDirectory whose argument is the Target path. The constructor supplies
 * an option group with a single folder option named "Target". The Target property reads and writes
 * that value in CreationParameters.StringOptions under the same key. Validation and code
 * generation both get Target through the parameter provider. The action uses no assets and
 * produces no test resources.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
	using System;
	using System.Collections.Generic;
	using System.CodeDom;
	using System.Linq.Expressions;
	using GarbeNix.LegiTest.Core.Categories;
	using GarbeNix.LegiTest.Core.Helper;
	using GarbeNix.LegiTest.Contracts.Core;
	using GarbeNix.LegiTest.Contracts.Generation;

	using GarbeNix.Common.Options;
	using GarbeNix.Common.Wrappers;
	using System.IO;

	public class DirectoryCreateAction : TestStepAction
	{
		internal const string ActionName = "Directory Create";

		#region Constructors
		public static readonly Guid UniqueActionTypeId = new Guid("95C1A99D-00F1-4B4F-B45C-36E8D5B27861");

		public DirectoryCreateAction()
			: base(UniqueActionTypeId, CreateOptionGroup())
		{
			Name = ActionName;
			TestCategory = DirectoryTestCategory.Instance;
			IconGeometry = "M14,5.1290002 L12.727,11.107 12.576,11.838 4.2820001,14 2.1270001,7.5619999 3.701,7.5619999 4.559,12.671 4.7430001,11.79 5.5450001,8.0959998 6.9629999,7.7329999 7.5100003,6.7960001 z M10.889,4.2659999 L11.062,4.9889999 5.7020002,6.3660002 5.7020002,5.7020002 7.5630002,5.7020002 7.5630002,5.0960003 z M1.86,0 L3.7019999,0 3.7019999,1.8609999 5.5619998,1.8609999 5.5619998,3.702 3.7019999,3.702 3.7019999,5.5630003 1.86,5.5630003 1.86,3.702 0,3.702 0,1.8609999 1.86,1.8609999 z";
		}
		#endregion

		#region Private Methods
		private static IOptionGroup CreateOptionGroup()
		{
			var results = new OptionGroup("DirectoryCreate", "Directory create", "Create a directory on disk");

			// The "Target" key must match the key the Target property uses when it reads and
			// writes StringOptions.
			results.Add(new FolderOption("Target", "Target", "The name of the directory to create", String.Empty, false));
			return results;
		}
		#endregion

		#region Overrides
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				// The name comes from the property expression rather than a string literal, so
				// renaming Target keeps it in step.
				yield return PropertyHelper.GetPropertyName(() => Target);
			}
		}

		/// <summary>
		/// Validate the action
		/// </summary>
		/// <param name="parameterProvider"></param>
		/// <returns></returns>
		protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
		{
			var results = ValidationResultFactory.Create(errors =>
			{
				// This checks the value the provider resolves for this action's UniqueId, not the
				// stored option directly. A null, empty or whitespace-only value adds the error.
				if (String.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => Target)))
				{
					errors.Add("No target selected");
				}
			});

			return results;
		}

		public string Target
		{
			get { return CreationParameters.StringOptions["Target"]; }
			set { CreationParameters.StringOptions["Target"] = value; }
		}
		#endregion

		public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			// Because this method is an iterator, these checks run only when the sequence is first
			// enumerated, not when the method is called.
			if (container == null) throw new ArgumentNullException("container");
			if (context == null) throw new ArgumentNullException("context");

			// The argument comes from GetParameterExpression, so the generated call receives
			// Target in its parameterizable form.
			var directoryCreate = new CodeMethodInvokeExpression(
				new CodeTypeReferenceExpression(typeof(Directory)),
				"CreateDirectory",
				GetParameterExpression<string>(() => Target));

			yield return new CodeExpressionStatement(directoryCreate);
		}

		#region Asset management
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			// An empty sequence, since creating a directory references no assets.
			yield break;
		}
		#endregion

		public override IEnumerable<ITestResource> GeneratedTestResources
		{
			get { yield break; }
		}
	}
}
