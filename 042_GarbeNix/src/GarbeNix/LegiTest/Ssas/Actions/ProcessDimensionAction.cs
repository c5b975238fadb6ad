namespace GarbeNix.LegiTest.Ssas.Actions
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq.Expressions;
    using System.Xml;
    using Common.Options;
    using Contracts.Core;
    using Contracts.Generation;
    using Core.Helper;
    using Enums;
    using Helpers;
    using Microsoft.AnalysisServices.Xmla;

    /// <summary>
    /// Represents a task that will perform xmla processing on a dimension.
    /// </summary>
    public class ProcessDimensionAction : ProcessXmlaAction
    {
        /// <summary>
        /// The unique action type id for this action.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("B12896E0-CDD0-4EC1-B213-3EB648059721");

        /// <summary>
        /// A reusable instance of the display name.
        /// </summary>
        internal const string ProcessDimensionLabel = "Process Dimension";

        /// <summary>
        /// Default constructor for the ProcessDimensionAction class.
        /// </summary>
        public ProcessDimensionAction()
            : base(
            UniqueActionTypeId, CreateDefaultOptions(), "Process Dimension")
        {
            // The display name reuses the shared label so the name and the option group title stay
            // identical.
            this.Name = ProcessDimensionLabel;

            // Path geometry for the action's icon, drawn in a roughly 14 by 14 unit box.
            this.IconGeometry = "M12.244,4.5390001 L12.113,7.1819999 11.233,6.3050002 5.855,11.682 11.943,11.682 11.943,10.442 13.907,12.224 11.943,14 11.943,12.758 4.019,12.758 4.019,5.7319999 4.6150001,6.327 5.0940002,5.847 5.0940002,10.923 10.473,5.5439999 9.5950003,4.666 z M2.508,0 C3.8940001,0 5.016,1.1230001 5.016,2.5080001 L5.016,2.8430002 5.018,2.8430002 5.804,2.053 5.804,3.367 4.614,4.5590001 3.4220001,3.368 3.4220001,2.053 4.21,2.842 4.21,2.5080001 C4.2100001,1.569 3.446,0.80699992 2.508,0.80699992 1.5700002,0.80699992 0.80800009,1.569 0.80800009,2.5080001 0.80800009,3.135 1.152,3.677 1.6600001,3.9720001 L1.1700001,4.625 C0.46799994,4.181 0,3.4 0,2.5080001 0,1.1230001 1.1240001,0 2.508,0 z";
        }

        /// <summary>
        /// A collection of supported process modes for this action.
        /// Returns ProcessClear, ProcessData, ProcessDefault, ProcessFull, ProcessIndexes, ProcessUpdate.
        /// </summary>
        public override Collection<ClassicProcessMode> ValidProcessModes
        {
            get
            {
                // A new collection is built on every read, so callers may modify the result
                // without affecting other callers.
                return new Collection<ClassicProcessMode>
                           {
                               ClassicProcessMode.ProcessClear,
                               ClassicProcessMode.ProcessData,
                               ClassicProcessMode.ProcessDefault,
                               ClassicProcessMode.ProcessFull,
                               ClassicProcessMode.ProcessIndexes,
                               ClassicProcessMode.ProcessUpdate
                           };
            }
        }

        /// <summary>
        /// Helper function to create the actions options.
        /// </summary>
        /// <returns>The option group for this action.</returns>
        private static IOptionGroup CreateDefaultOptions()
        {
            // Option names here act as keys for the CreationParameters lookups, so renaming one
            // requires updating the matching property accessor.
            var optionContainer = new OptionGroup("ProcessDimensionAction", ProcessDimensionLabel, "Process an SSAS Dimension");
            // Server, dimension and database start empty; an empty dimension is rejected by
            // ValidateSpecificParameters.
            optionContainer.Add(new StringOption("Server", "Server", "The SSAS Server on which to process the dimenison", string.Empty, false));
            optionContainer.Add(new StringOption("DimensionId", "Dimension ID", "The ID of the dimension to process", string.Empty, false));
            optionContainer.Add(new StringOption("DatabaseId", "Database ID", "The ID of the database containing the dimension to process", string.Empty, false));
            // ProcessDefault is the starting mode and must be one of the values listed in
            // ValidProcessModes.
            optionContainer.Add(new EnumOption<ClassicProcessMode>("ProcessMode", "Process Mode", "The type of processing that will occur for the selected dimension", ClassicProcessMode.ProcessDefault));
            // Defaults to true, so a failed process fails the action unless the user turns this
            // off.
            optionContainer.Add(new BoolOption("FailOnProcessFailure", "Fail on Process Failure", "Describes whether or not the action should fail if the process fails.", true));
            return optionContainer;
        }

        /// <summary>
        /// Generates a sequence of properties that the parameter management infra-structure can directly remap.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // These names must match the properties exposed by this action; only server,
                // database and dimension are listed, so process mode and the fail flag cannot be
                // remapped by the parameter infrastructure.
                yield return PropertyHelper.GetPropertyName(() => this.Server);
                yield return PropertyHelper.GetPropertyName(() => this.DatabaseId);
                yield return PropertyHelper.GetPropertyName(() => this.DimensionId);
            }
        }

        /// <summary>
        /// Gets a value indicating which item type will be processed by this action.
        /// </summary>
        public override SsasItemType ItemType
        {
            get
            {
                // The base class uses this to know that the processed object is a dimension.
                return SsasItemType.Dimension;
            }
        }

        /// <summary>
        /// Helper function to validate this object.
        /// </summary>
        /// <param name="errors">The collection of errors.</param>
        /// <param name="parameterProvider">The parameter provider.</param>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            // Both arguments are required; a null here is a caller error rather than a validation
            // failure, so it throws instead of adding to the list.
            if (errors == null)
            {
                throw new ArgumentNullException("errors");
            }

            if (parameterProvider == null)
            {
                throw new ArgumentNullException("parameterProvider");
            }

            // The dimension is read through the parameter provider rather than the property
            // directly, so a value supplied by a parameter counts; an empty or whitespace-only
            // result adds an error instead of throwing.
            if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.DimensionId)))
            {
                errors.Add("No dimension selected");
            }
        }

        /// <summary>
        /// Gets or sets the dimension id value.
        /// </summary>
        public string DimensionId
        {
            get
            {
                // The key "DimensionId" must match the option name registered in
                // CreateDefaultOptions, otherwise the lookup will not find the stored value.
                return this.CreationParameters.StringOptions["DimensionId"];
            }

            set
            {
                this.CreationParameters.StringOptions["DimensionId"] = value;
            }
        }

        /// <summary>
        /// Gets IEnumerable code statements for the given container.
        /// </summary>
        /// <param name="container">An object that contains test suites.</param>
        /// <param name="context">An object that provides an asset dependency infrastructure for an entire generation run.</param>
        /// <returns>The list of <see cref="CodeStatement" />.</returns>
        public override IEnumerable<CodeStatement> CreateStatements(
            ITestSuiteContainer container,
            IGenerationContext context)
        {
            // The generated test calls into the Xmla client library, so the test suite container
            // must reference its assembly or the generated code will not compile.
            container.AddAssemblyReferenceFor(typeof(XmlaClient));
            // The generated call passes server, database, dimension and the fail flag through
            // GetParameterExpression so they can be remapped at run time, but the process mode is
            // baked in as a literal enum name, so changing the mode requires regenerating the
            // code.
            var processDimensionMethodInvoke = new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(XmlaHelper)), "ProcessDimension"),
                this.GetParameterExpression(() => this.Server),
                this.GetParameterExpression(() => this.DatabaseId),
                this.GetParameterExpression(() => this.DimensionId),
                new CodePrimitiveExpression(Enum.GetName(typeof(ClassicProcessMode), this.ClassicProcessMode)),
                this.GetParameterExpression(() => this.FailOnProcessFailure));

            yield return new CodeExpressionStatement(processDimensionMethodInvoke);
        }
    }
}
