/*
 * Defines a test step that counts the rows of a database table and stores the count as a named
 * test resource. Its three settings live in an option group built by CreateCreationParameters, and
 * the properties read and write them by property name. During generation, CreateStatements emits
 * the connection asset's statements into a variable named connection, then a call to
 * DatabaseHelper.GetRowCount whose result is stored under TargetResourceKey. ValidateParameters
 * checks the same settings, and GeneratedTestResources declares the stored value as Int32.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Linq.Expressions;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Contracts.Generation;
using System.Globalization;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class TableRowCountAction : TestStepAction
    {
        internal const string ActionDisplayName = "Table Row Count";
        /// <summary>
        /// Identifies this action type and is handed to the base class by the constructor.
        /// </summary>
        internal static readonly Guid UniqueActionTypeId = new Guid("52A1B1F4-0EF5-4927-ACC8-99825C6C2D39");

        /// <summary>
        /// CreateCreationParameters is static because it runs inside the base constructor call,
        /// before this instance exists.
        /// </summary>
        public TableRowCountAction()
            : base(UniqueActionTypeId, CreateCreationParameters())
        {
            Name = ActionDisplayName;
            TestCategory = DataManagementTestCategory.Instance;

            IconGeometry = "M70.614997,55.556999 L79.605003,60.652 65.374,79.376999 65.374,79.674004 87.999999,76.681 87.999999,86.869003 65.374,84.171997 65.374,84.469002 79.762001,102.452 70.317001,107.843 61.320999,86.869003 61.025001,86.869003 51.291999,107.999 42.751998,102.601 56.979,84.322998 56.979,84.026001 34.810001,86.869003 34.810001,76.681 56.833999,79.528999 56.833999,79.232002 42.751998,60.949001 51.888999,55.701 61.176998,76.531998 61.478,76.531998 z M56.710998,9.283 L8.4689994,13.745001 8.4689994,31.125 56.710998,30.011999 z M65.18,0 L65.18,50.507 61.255001,59.518002 56.710998,49.327 56.710998,39.546001 8.4689994,39.903999 8.4689994,55.249001 36.716999,56.344002 32.316001,58.870998 37.45,65.537003 8.4689994,63.971001 8.4689994,81.053001 27.809999,83.446999 27.809999,91.954002 0,88.503998 0,6.0180006 z";
        }

        public Guid ConnectionAssetId
        {
            // The key must equal the name passed with nameof in CreateCreationParameters, or the
            // lookup reaches a different option.
            get { return CreationParameters.ComposedOptions<Guid>()[PropertyHelper.GetPropertyName(() => ConnectionAssetId)]; }
            set { CreationParameters.ComposedOptions<Guid>()[PropertyHelper.GetPropertyName(() => ConnectionAssetId)] = value; }
        }

        public string TargetTableName
        {
            get { return CreationParameters.StringOptions[PropertyHelper.GetPropertyName(() => TargetTableName)]; }
            set { CreationParameters.StringOptions[PropertyHelper.GetPropertyName(() => TargetTableName)] = value; }
        }

        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions[PropertyHelper.GetPropertyName(() => TargetResourceKey)]; }
            set { CreationParameters.StringOptions[PropertyHelper.GetPropertyName(() => TargetResourceKey)] = value; }

        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only the table name can be parameterized; the connection and the resource key
                // stay fixed.
                yield return PropertyHelper.GetPropertyName(() => TargetTableName);
            }
        }

        static IOptionGroup CreateCreationParameters()
        {
            var options = new OptionGroup("TableRowCount", ActionDisplayName, "Count the number of rows in a table");
            options.Add(new TestAssetPickerOption(nameof(ConnectionAssetId), "Connection Asset", "The connection asset", new[] { CoreAssetGroups.Connections }));
            options.Add(new StringOption(nameof(TargetTableName), "Target Table Name", "The name of the table to get the row count for", string.Empty, false));
            options.Add(new GeneratedResourceKeyOption(nameof(TargetResourceKey), "Target Resource Key", "The key to give to the row count value"));
            return options;
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Because this method is an iterator, this lookup and the exception below run only
            // when the caller starts enumerating, not when CreateStatements is called.
            var connectionAsset = container.GetAsset(ConnectionAssetId);

            if (connectionAsset == null)
                throw new InvalidOperationException(String.Format(CultureInfo.CurrentCulture, "Unable to locate connection asset with id '{0}'.", ConnectionAssetId));

            // The asset's statements come first so that the variable named connection exists
            // before the GetRowCount call reads its ProviderInvariantName and ConnectionString.
            foreach (var statement in connectionAsset.ReadToVariable("connection"))
            {
                yield return statement;
            }

            // The table name goes through GetParameterExpression, matching its listing in
            // ParameterizablePropertyNames, while provider and connection string come from the
            // connection variable.
            var rowCountInvocation = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(DatabaseHelper)), "GetRowCount",
                new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ProviderInvariantName"),
                new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "ConnectionString"),
                GetParameterExpression(() => TargetTableName));

            // The count is stored under TargetResourceKey, the same key that
            // GeneratedTestResources declares as Int32.
            yield return context.TestResources.Store(TargetResourceKey, rowCountInvocation);
        }

        public override ElementEditor CreateUserEditorControl()
        {
            return new TableRowCountActionEditor();
        }

        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create((errors) =>
            {
                // The two connection checks exclude each other, so the asset lookup runs only for
                // a set id; errors accumulate, so an empty id plus a blank table name give two
                // messages.
                if (ConnectionAssetId == Guid.Empty)
                {
                    errors.Add("No connection asset selected");
                }
                else if (this.GetAsset(ConnectionAssetId) == null)
                {
                    errors.Add("Connection asset selected could not be found");
                }

                // IsNullOrWhiteSpace rejects a name of only spaces as well as null and empty.
                if (String.IsNullOrWhiteSpace(TargetTableName))
                {
                    errors.Add("No target table name provided");
                }

                if (String.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No target resource key provided");
                }
            });
        }

        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Yields exactly one id, the stored connection id, whatever its value.
            yield return ConnectionAssetId;
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                yield return new TestResource(this, TargetResourceKey, typeof(Int32).FullName, typeof(Int32).Name);
            }
        }
    }
}
