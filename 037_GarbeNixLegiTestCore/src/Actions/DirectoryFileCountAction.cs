/*
 * Defines a test step action that does not count files itself but emits CodeDom statements; at
 * test run time these call Directory.GetFiles with the configured target, pattern and search
 * option and store the array length as a test resource. The option group built for the base
 * constructor declares the options, and the properties read and write CreationParameters entries
 * under the same option names. Validation and generation resolve Target and Pattern through
 * parameters, while Recursive and TargetResourceKey are read straight from the stored options.
 * GeneratedTestResources advertises the stored count under the same key so later steps can consume
 * it.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.IO;

    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Elements;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Core.Options;

    /// <summary>
    /// Test step action to count the number of files in a directory.
    /// </summary>
    public class DirectoryFileCountAction : TestStepAction
    {
        /// <summary>
        /// The unique action type id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("7C155361-F990-4431-A5E6-0CD0FEB5935F");

        /// <summary>
        /// The name
        /// </summary>
        internal const string FileCountActionName = "Directory File Count";

        /// <summary>
        /// Initializes a new instance of the <see cref="DirectoryFileCountAction"/> class.
        /// </summary>
        public DirectoryFileCountAction()
            : base(UniqueActionTypeId, CreateOptionGroup())
        {
            this.Name = FileCountActionName;
            this.TestCategory = DirectoryTestCategory.Instance;
            this.IconGeometry = "M12.972,6.814 L12.972,8.05 12.705,8.05 z M5.9780002,5.0850001 L5.9780002,5.8870002 1.818,6.9389999 2.7909999,12.735 2.977,11.849 3.6860001,8.6630001 5.1129999,8.2969999 5.664,7.3540001 12.194,5.678 11.009,11.163 10.857,11.899 2.513,14.074 0,6.5649999 z M6.9770002,1.3940001 L10.422,1.3940001 12.971,3.9440001 12.971,4.4450001 11.971,4.702 11.971,4.3580001 10.008,4.3580001 10.008,2.3940001 7.9770002,2.3940001 7.9770002,5.7270001 6.9770002,5.9840001 z M8.4390001,0 L11.883,0 14.432,2.55 14.432,6.6550001 13.971,6.6550001 13.971,3.5300001 13.432,2.9909999 13.432,2.964 13.405,2.964 11.469,1.027 11.469,1 11.441,1 10.837,0.39400005 8.4390001,0.39400005 z";
        }

        /// <summary>
        /// Gets a group containing all of the configuration options for this Action.
        /// </summary>
        /// <returns>The option group</returns>
        private static IOptionGroup CreateOptionGroup()
        {
            OptionGroup group = new OptionGroup("DirectoryCreate", "Directory file count", "Count the files in a directory on disk");
            // Defaults to an empty string, so a newly added action fails validation until a
            // directory is chosen.
            group.Add(new GarbeNix.Common.Options.FolderOption("Target", "Target", "The name of the directory in which to count files", string.Empty, false));
            group.Add(new GarbeNix.Common.Options.BoolOption("Recursive", "Recursive", "True if files in sub-folders should be counted", false));
            // The default pattern "*.*" lets the action count every file without extra
            // configuration.
            group.Add(new GarbeNix.Common.Options.StringOption("Pattern", "Pattern", "The pattern for files to match", "*.*", false));
            // This key names the resource that CreateStatements stores and GeneratedTestResources
            // advertises, so all three must agree.
            group.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the file count placed in the test resources", false));

            return group;
        }

        /// <inheritdoc/>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only Pattern and Target are reported as parameterizable; Recursive and
                // TargetResourceKey are fixed when the test is designed.
                yield return PropertyHelper.GetPropertyName(() => this.Pattern);
                yield return PropertyHelper.GetPropertyName(() => this.Target);
            }
        }

        /// <inheritdoc/>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            var validationResult = ValidationResultFactory.Create(
                errors =>
                {
                    // Target and Pattern are looked up through the parameter provider, keyed by
                    // this action's UniqueId and the property, and whitespace-only values count as
                    // missing.
                    if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.Target)))
                    {
                        errors.Add("No target selected");
                    }

                    if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.Pattern)))
                    {
                        errors.Add("No pattern specified");
                    }

                    // The resource key is not parameterizable, so it is checked directly on the
                    // stored option.
                    if (string.IsNullOrWhiteSpace(this.TargetResourceKey))
                    {
                        errors.Add("No resource key specified");
                    }
                });

            // All three checks run independently, so one result can carry up to three errors.
            return validationResult;
        }

        /// <summary>
        /// Gets or sets the target directory
        /// </summary>
        public string Target
        {
            // The dictionary key must match the option name "Target" declared in
            // CreateOptionGroup; the other properties follow the same rule for their own options.
            get { return this.CreationParameters.StringOptions["Target"]; }
            set { this.CreationParameters.StringOptions["Target"] = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether files in sub-folders should be counted
        /// </summary>
        public bool Recursive
        {
            get { return this.CreationParameters.BoolOptions["Recursive"]; }
            set { this.CreationParameters.BoolOptions["Recursive"] = value; }
        }

        /// <summary>
        /// Gets or sets the file pattern
        /// </summary>
        public string Pattern
        {
            get { return this.CreationParameters.StringOptions["Pattern"]; }
            set { this.CreationParameters.StringOptions["Pattern"] = value; }
        }

        /// <summary>
        /// Gets or sets the resource key to store the file count under
        /// </summary>
        public string TargetResourceKey
        {
            get { return this.CreationParameters.StringOptions["TargetResourceKey"]; }
            set { this.CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <inheritdoc/>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
            {
                // Because this method is an iterator, these argument checks run only when the
                // caller starts enumerating the result, not when the method is called.
                throw new ArgumentNullException("container");
            }

            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // The search depth is fixed when the code is generated: Recursive true gives a
            // reference to SearchOption.AllDirectories in the emitted code, and false gives
            // TopDirectoryOnly. Changing Recursive therefore needs regeneration.
            SearchOption searchOption = this.Recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;

            // Builds the expression Directory.GetFiles(target, pattern, SearchOption.X) from the
            // parameter expressions for Target and Pattern. Its Length property becomes the stored
            // count, and a missing directory surfaces as an exception only when the generated test
            // runs.
            CodeMethodInvokeExpression getFilesCall = new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(typeof(Directory)),
                "GetFiles",
                this.GetParameterExpression(() => this.Target),
                this.GetParameterExpression(() => this.Pattern),
                new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(typeof(SearchOption)), searchOption.ToString()));

            // store the resulting file count under the given key
            yield return context.TestResources.Store(this.TargetResourceKey, new CodePropertyReferenceExpression(getFilesCall, "Length"));
        }

        /// <inheritdoc/>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Counting files references no assets, so the sequence is empty.
            yield break;
        }

        /// <inheritdoc/>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            // Declares one resource under TargetResourceKey, with type name System.Int64 and
            // display type "Integer", so consumers can find the value stored by CreateStatements.
            get { yield return new TestResource(this, this.TargetResourceKey, typeof(long).FullName, "Integer"); }
        }
    }
}
