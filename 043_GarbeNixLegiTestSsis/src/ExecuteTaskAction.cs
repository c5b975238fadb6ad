/*
 * Defines a test step that, at generation time, emits CodeDOM statements which fetch a loaded SSIS
 * package and its action provider from test resources, run one task by reference, optionally
 * assert that it succeeded, and store the boolean outcome under a resource key. Its four settings
 * live in the option group built for the base constructor and are read back through properties
 * indexed by the same option names, so those names must stay in step. Validation and structure
 * browsing both look up the package resource among the resources available to the owning test or
 * group, and skip that lookup when there is no owner.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Linq;
using System.Threading.Tasks;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.LegiTest.Core.Actions;
using System.ComponentModel.Composition;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Ssis.Properties;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Elements;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Executes a single task of a loaded SSIS package
    /// </summary>
    public class ExecuteTaskAction : TestStepAction, IPackageStructureProvider
    {
        internal const string ActionName = "Execute Task";

        /// <summary>
        /// What the unique id of the action is that can be used to load the action
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("B7C2293A-0A69-4DFE-BB76-1D386513D688");

        /// <summary>
        /// Constructor that sets names and identifiers properly
        /// </summary>
        public ExecuteTaskAction()
            : base(UniqueActionTypeId, CreateOptionGroup())
        {
            Name = ActionName;
            TestCategory = Core.Categories.SsisTestCategory.Instance;
            IconGeometry = "M0,7.926 L5.4219998,7.926 5.4219998,13.348 0,13.348 z M9.7569999,7.9250001 L13.347999,7.9250001 13.347999,13.347 9.7580003,13.347 12.099,10.636 z M7.5419997,7.273 L10.446999,10.637 7.5419997,14 7.5419997,12.251 6.6719998,12.251 6.6719998,9.0210003 7.5419997,9.0210003 z M10.635,2.9000001 L13.999,5.8060002 12.251,5.8060002 12.251,6.6760001 9.0209998,6.6760001 9.0209998,5.8060002 7.2729997,5.8060002 z M7.9250001,0 L13.347,0 13.347,3.5910001 10.635,1.2480001 7.9250001,3.5900002 z M0.7369999,0 L3.4439999,2.7060003 0.7369999,5.4130001 z";
        }
        /// <summary>
        /// Builds the option set handed to the base constructor; the keys given here are the ones
        /// the properties below index into, and the defaults are an empty task reference and
        /// failing when the task fails.
        /// </summary>
        private static IOptionGroup CreateOptionGroup()
        {
            var optionGroup = new OptionGroup("ExecuteTaskAction", ActionName, "Execute an SSIS Task");
            // The package choice is tied to PackageHolder's full type name, which is the resource
            // type this option accepts.
            optionGroup.Add(new TestResourceOption("PackageHolderKey", "Package", "The package loaded that contains the task for execution", new[] { typeof(PackageHolder).FullName }));
            optionGroup.Add(new StringOption("TaskReference", "Task Reference", "The reference to the task to be executed", string.Empty));
            optionGroup.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the result of the task placed in the test resources", false));
            optionGroup.Add(new BoolOption("FailOnTaskFailure", "Fail on task failure", "True if the test should fail if the task does not execute", true));
            return optionGroup;
        }
        ///<summary>
        /// Creates the statements that execute the task and store its result
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The emitted code calls ExecuteTask on an SSIS action provider, so the generated test
            // must reference the assembly that holds SsisSourceProviderBase.
            container.AddAssemblyReferenceFor(typeof(SsisSourceProviderBase));
            // Emits statements that set up the locals named package and actionProvider from the
            // resource under PackageHolderKey; the statements below refer to those exact names.
            foreach (var statement in PackageHolder.GetResourceWithActionProvider(context, PackageHolderKey, "package", "actionProvider"))
            {
                yield return statement;
            }
            // Declared without a value because ExecuteTask fills it through its out argument.
            yield return new CodeVariableDeclarationStatement(typeof (string), "messages");
            // Generates roughly: bool executionResult = actionProvider.ExecuteTask(package,
            // "<TaskReference>", out messages);
            yield return new CodeVariableDeclarationStatement(typeof(bool), "executionResult",new CodeMethodInvokeExpression(
                        new CodeVariableReferenceExpression("actionProvider"),
                         "ExecuteTask",
                         new CodeVariableReferenceExpression("package"), new CodePrimitiveExpression(TaskReference), new CodeDirectionExpression(FieldDirection.Out,
                           new CodeVariableReferenceExpression("messages"))));
            var executionResult = new CodeVariableReferenceExpression("executionResult");
			// When false, no assertion is emitted, and a failed task only shows up as a false
			// value in the stored resource.
			if (FailOnTaskFailure)
			{
				// Builds the run-time expression "Task execution failed: " + messages, so the
				// assertion text includes whatever the provider reported.
				var failureMessage = new CodeBinaryOperatorExpression(new CodePrimitiveExpression("Task execution failed: "),CodeBinaryOperatorType.Add,new CodeVariableReferenceExpression("messages"));
				foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.ExecuteTaskAction_CreateStatements_Task_Execution_Result,
				executionResult, new CodePrimitiveExpression(true), executionResult, failureMessage))
				{
					yield return statement;
				}
			}
			// Makes the boolean outcome available to later steps under TargetResourceKey, matching
			// the bool resource announced by GeneratedTestResources.
			yield return context.TestResources.Store(TargetResourceKey,
			                                                          executionResult);
        }
        /// <summary>
        /// Validate the parameters added
        /// </summary>
        protected sealed override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                // Listing available resources needs an owning test or group, so an unowned action
                // only gets the two checks that follow.
                if ((OwningTest != null) || (OwningGroup != null))
                {
                    var availableResources = GetAvailableTestResources().ToList();

                    if (string.IsNullOrEmpty(PackageHolderKey))
                    {
                        errors.Add("No resource key specified for the package to execute");
                    }
                    else
                    {
                        // Matches on resource key alone, using ordinal, case-sensitive string
                        // equality.
                        var packageFound = availableResources.Any(x => x.ResourceKey == PackageHolderKey);
                        if (!packageFound)
                        {
                            errors.Add("Resource for the package to execute not created by any previous test actions");
                        }
                    }
                }
                // Whitespace-only values count as missing here, whereas the package key check
                // above uses IsNullOrEmpty.
                if (string.IsNullOrWhiteSpace(TaskReference))
                {
                    errors.Add("No task reference specified");
                }
                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No target resource key specified");
                }
            });
        }
        /// <summary>
        /// The key to the package to execute
        /// </summary>
        public string PackageHolderKey
        {
            // Reads the value stored under the key that the TestResourceOption registers in
            // CreateOptionGroup.
            get { return CreationParameters.ComposedOptions<string>()["PackageHolderKey"]; }
            set { CreationParameters.ComposedOptions<string>()["PackageHolderKey"] = value; }
        }

        /// <summary>
        /// The task reference
        /// </summary>
        public string TaskReference
        {
            get { return CreationParameters.StringOptions["TaskReference"]; }
            set { CreationParameters.StringOptions["TaskReference"] = value; }
        }

        /// <summary>
        /// The target resource key
        /// </summary>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

		/// <summary>
		/// Whether or not to fail when the task fails
		/// </summary>
		public bool FailOnTaskFailure
		{
			get { return CreationParameters.BoolOptions["FailOnTaskFailure"]; }
			set { CreationParameters.BoolOptions["FailOnTaskFailure"] = value; }
		}
		
        /// <summary>
        /// Get the provider of the structure that is used for the items
        /// grabs the provider of the structure from the package loaded from
        /// the package
        /// </summary>
        public SsisItem Structure
        {
            get
            {
                // Null when no structure provider is found or the provider has no structure.
                var structure = GetStructureProvider()?.Structure;
                if (structure == null) return null;
                // First pass unlinks every item that is not a package, task or folder from its
                // parent; ToList collects the matches before any removal, so the tree is not
                // modified while it is being enumerated.
                structure.Flatten(x => x.Children).Where(x => x.ItemType != SsisItemType.Package && x.ItemType != SsisItemType.Task && x.ItemType != SsisItemType.Folder).ToList().Each(x => { x.Parent.Children.Remove(x); });
                // Runs after the first pass, so folders it emptied are dropped too. Example:
                // folder A holding only an empty folder B loses B, but A stays, because A still
                // had a child when the list was built.
                structure.Flatten(x => x.Children).Where(x => x.ItemType == SsisItemType.Folder && (x.Children == null || x.Children.Count == 0)).ToList().Each(x => { x.Parent.Children.Remove(x); });
                return structure;
            }
        }
        /// <summary>
        /// Get the structure provider representing the provider.
        /// </summary>
        protected IPackageStructureProvider GetStructureProvider()
        {
            var packageHolderKey = PackageHolderKey;
            if (OwningTest == null && OwningGroup == null) return null;
            // Returns the element that emitted the first resource with the matching key, if it can
            // supply a package structure; otherwise null, as it also is when there is no owner.
            return GetAvailableTestResources().FirstOrDefault(x => x.ResourceKey == packageHolderKey)?.EmittingElement as IPackageStructureProvider;
        }
        /// <summary>
        /// The time since last refreshed, or null if the refresh has never occurred
        /// </summary>
        public DateTime? LastRefreshed => GetStructureProvider()?.LastRefreshed;

        /// <summary>
        /// Refreshes the metadata of the package structure
        /// </summary>
        public void RefreshMetadata()
        {
            // Does nothing when no structure provider is found.
            GetStructureProvider()?.RefreshMetadata();
        }

        /// <summary>
        /// Return the UI element to use for editing the test
        /// </summary>
        public override ElementEditor CreateUserEditorControl()
        {
            return new ExecuteTaskEditor();
        }

        /// <summary>
        /// Get the assets involved
        /// </summary>
        public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Reports no assets; yield break produces an empty sequence.
            yield break;
        }
        /// <summary>
        /// The test resources it creates when needed at test time.
        /// </summary>
        public sealed override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Announces one bool resource under TargetResourceKey, the same key
                // CreateStatements stores to, so later steps can select it.
                yield return new TestResource(this, TargetResourceKey, typeof(bool).FullName, "Task result");
            }
        }
    }
}
