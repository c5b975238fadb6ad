/*
 * Defines a test step that loads one resource of a tabular data package file as a grid and keeps
 * it under a resource key for later steps. Its settings are held in
 * CreationParameters.StringOptions under the keys created by CreateOptions, and the three
 * properties read and write those entries. At generation time, CreateStatements emits a call to
 * TabularDataPackageHelper.LoadGrid and stores the result under TargetResourceKey.
 * GeneratedTestResources declares that key as an IGrid. GetColumns reads the same file and
 * resource directly through the helper, so the grid's columns are known without running the
 * generated code.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Linq;
using System.Linq.Expressions;
using System.Text.RegularExpressions;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.AssetGatherers;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Loads a table-based file into a grid and stores for later use
    /// </summary>
    public class LoadTabularFileAction : TestStepAction, IGridColumnProvider
    {
        /// <summary>
        /// Serves both as the step's initial Name and as the display name of its option group.
        /// </summary>
        internal const string DefaultActionName = "Load Tabular File Table";

        #region Constructor

        /// <summary>
        /// Creates a new LoadTabularFileAction with no parameters
        /// </summary>
        public LoadTabularFileAction() : base(UniqueActionTypeId, CreateOptions())
        {
            // Sets the display name, the file category and the vector path drawn as the step's
            // icon.
            Name = DefaultActionName;
            TestCategory = FileTestCategory.Instance;
            IconGeometry =
                "M0,4.6339998 L5.5780001,4.6339998 5.5780001,5.5630002 0,5.5630002 z M0,2.283 L5.5780001,2.283 5.5780001,3.214 0,3.214 z M7.5780001,1.779 L8.9040003,1.779 13.581,6.4569997 13.581,13.991 2.586,13.991 2.586,7.5630002 4.165,7.5630002 4.165,12.412 12.002,12.412 12.002,7.112 8.2489997,7.112 8.2500001,3.3589999 7.5780001,3.3589999 7.5780001,2.93 7.5780001,2.634 z M0,0 L5.5780001,0 5.5780001,0.9300001 0,0.9300001 z";
        }
        #endregion

        public enum Mode { Lines, Matches }

        public static readonly Guid UniqueActionTypeId = new Guid("806E4D4B-FE27-4C65-B9BA-92E0511C231D");


        /// <summary>
        /// Each call returns a new editor bound to this action.
        /// </summary>
        public override ElementEditor CreateUserEditorControl()
        {
            return new LoadTabularFileActionEditor(this);
        }

        /// <summary>
        /// Only the file and resource path may be bound to test parameters, so TargetResourceKey is
        /// always read directly from its property in validation and generation.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => DataPackageFile);
                yield return PropertyHelper.GetPropertyName(() => ResourcePath);
            }
        }

        #region Static methods

        /// <summary>
        /// Creates the group of options to contribute to the options editor
        /// </summary>
        /// <returns>The options to contribute to the options editor</returns>
        static IOptionGroup CreateOptions()
        {
            // These option names are the keys the properties below use in
            // CreationParameters.StringOptions, so the two must stay in step.
            var optionGroup = new OptionGroup("LoadTabularFileTable", DefaultActionName, "Loads a table from a tabular file");
            optionGroup.Add(new FileOption("DataPackageFile", "Data Package File", "The path to the tabular data package file.", string.Empty, false));
            optionGroup.Add(new StringOption("ResourcePath", "Path Of Resource", "The path to the resource from the data package file", string.Empty, false));
            optionGroup.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to assign the grid load", false));

            return optionGroup;
        }

        #endregion

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Text.RegularExpressions.Regex", Justification = "Object creation is for validation.")]
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // The three checks run independently, so an action with nothing filled in reports
            // three errors at once.
            var result = Helper.ValidationResultFactory.Create(errors =>
            {
                // The file and resource path are resolved through the parameter provider, so a
                // value bound to a parameter is checked as it resolves, not as stored.
                if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => DataPackageFile)))
                {
                    errors.Add("No target file selected");
                }
                if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => ResourcePath)))
                {
                    errors.Add("No table selected");
                }

                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No resource key specified");
                }
            });

            return result;
        }

        public string DataPackageFile
        {
            get
            {
                return CreationParameters.StringOptions["DataPackageFile"];
            }
            set
            {
                CreationParameters.StringOptions["DataPackageFile"] = value;
            }
        }

        public string ResourcePath
        {
            get
            {
                return CreationParameters.StringOptions["ResourcePath"];
            }
            set
            {
                CreationParameters.StringOptions["ResourcePath"] = value;
            }
        }

        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // Builds the generated call TabularDataPackageHelper.LoadGrid(file, resourcePath),
            // with each argument taken from the expression GetParameterExpression gives for that
            // property.
            var invokeExpression = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(TabularDataPackageHelper)), "LoadGrid"),
                GetParameterExpression(() => DataPackageFile), 
                GetParameterExpression(() => ResourcePath));

            // Yields a single statement that stores the loaded grid under TargetResourceKey;
            // because this is an iterator, the null check on context runs only when the result is
            // first enumerated.
            yield return context.TestResources.Store(TargetResourceKey, invokeExpression);
        }

        /// <summary>
        /// The step reads a file path rather than another asset, so it reports no asset ids.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            return Enumerable.Empty<Guid>();
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Declares the stored value as an IGrid under the same key used in
                // CreateStatements, so later steps can find and type it.
                yield return new TestResource(this, TargetResourceKey, typeof(IGrid).FullName, "Grid");
            }
        }

        /// <summary>
        /// Resolves the parameters for the owning test and asks the helper for the columns of that
        /// resource in the file.
        /// </summary>
        public IList<GridColumn> GetColumns(ITestSuite suite)
        {
            if (suite == null)
            {
                throw new ArgumentNullException("suite");
            }

            var parameters = suite.CreateParameterProvider(OwningTest);
            var dataPackagePath = parameters.GetTypedParameter(UniqueId, () => DataPackageFile);
            var resourcePath = parameters.GetTypedParameter(UniqueId, () => ResourcePath);

            return TabularDataPackageHelper.GetResourceColumns(dataPackagePath, resourcePath);
        }
    }
}
