/*
 * Defines a test step action that processes a single SSAS table by emitting generated code rather
 * than contacting the server itself. CreateNewOptions builds the option group passed to the base
 * constructor, and the TableId and IsPre1200Compatibility properties, like the inherited Server,
 * DatabaseId, FailOnProcessFailure and ClassicProcessMode, read and write those options by key in
 * CreationParameters. Validation runs in the base class, which checks server and database and then
 * calls ValidateSpecificParameters here for the table. CreateStatements turns the stored settings
 * into one CodeDom call on XmlaHelper, picking the method and mode naming from the compatibility
 * flag.
 */
namespace GarbeNix.LegiTest.Ssas.Actions
{
    #region

    using System;
    using System.Collections.Generic;
    using System.CodeDom;
    using System.Collections.ObjectModel;
    using System.Linq;

    using GarbeNix.Common.Options;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Actions;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Ssas.Enums;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Ssas.Helpers;
    using GarbeNix.LegiTest.Core.Schema;

    using Microsoft.AnalysisServices.Xmla;
    #endregion

    /// <summary>
    ///     Process Table Action.
    /// </summary>
    public class ProcessTableAction : ProcessXmlaAction
    {
        #region Constants

        /// <summary>
        ///     Display name of the Process Table Action
        /// </summary>
        internal const string ActionName = "Process Table";

        #endregion

        #region Static Fields

        /// <summary>
        ///     Gets UniqueId for Process Table Action
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("336900B7-58BD-4CE0-B793-DA082F7F0FA0");

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ProcessTableAction"/> class.
        /// </summary>
        public ProcessTableAction() : base(UniqueActionTypeId, CreateNewOptions(), "Process Table")
        {
            // Reassigns Name from the ActionName constant after the base constructor has already
            // set it from the "Process Table" argument.
            this.Name = ActionName;
            this.IconGeometry =
                "M82.046001,69.034 L82.046001,99.677998 99.343998,99.677998 99.343998,69.034 z M52.338001,69.034 L52.338001,99.677998 73.751999,99.677998 73.751999,69.034 z M26.747,69.034 L26.747,99.677998 44.043999,99.677998 44.043999,69.034 z M82.046001,47.487 L82.046001,60.739998 99.343998,60.739998 99.343998,47.487 z M52.338001,47.487 L52.338001,60.739998 73.751999,60.739998 73.751999,47.487 z M54.771,18.814 L107.638,18.814 107.638,108 18.451999,108 18.451999,39.768 21.699,35.434999 33.771999,47.487 26.745998,47.487 26.745998,60.739998 44.043999,60.739998 44.043999,47.487 37.417,47.487 54.771,30.118999 z M19.344999,0 C30.028,0 38.691999,8.6679993 38.691999,19.346999 L38.691999,21.933999 38.698999,21.933999 44.771,15.839999 44.771,25.979 35.587999,35.17 26.388999,25.987 26.388999,15.839999 32.469,21.926998 32.469,19.346999 C32.469,12.106999 26.578,6.2269993 19.344999,6.2269993 12.105999,6.2269993 6.2220001,12.106999 6.2220001,19.346999 6.2220001,24.185999 8.882,28.370999 12.790999,30.646 L9.0169992,35.682999 C3.5999994,32.254999 0,26.231999 0,19.346999 0,8.6679993 8.6630001,0 19.344999,0 z";
        }

        #endregion

        #region Properties

        /// <summary>
        ///     Gets valid ProcessModes for this action
        /// </summary>
        public override Collection<ClassicProcessMode> ValidProcessModes
        {
            get
            {
                // A new collection is built on every read, so a caller that adds or removes modes
                // changes only its own copy; the five entries are the modes offered for tables.
                return new Collection<ClassicProcessMode>
                    {
                        ClassicProcessMode.ProcessClear, ClassicProcessMode.ProcessData,
                        ClassicProcessMode.ProcessDefault, ClassicProcessMode.ProcessDefrag,
                        ClassicProcessMode.ProcessFull
                    };
            }
        }

        #endregion

        #region Explicit Interface Methods

        /// <summary>
        /// Gets the parameterizable properties names from the TestAction object.
        /// </summary>
        /// <returns>
        /// The IEnumerable of strings of properties.
        /// </returns>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only the three string options are listed, so Server, DatabaseId and TableId can
                // come from a parameter provider at validation and generation time, while
                // ProcessMode and the two flags are always taken from the stored options.
                yield return PropertyHelper.GetPropertyName(() => Server);
                yield return PropertyHelper.GetPropertyName(() => DatabaseId);
                yield return PropertyHelper.GetPropertyName(() => TableId);
                yield break;
            }
        }
        #endregion
        
        #region Methods

        /// <summary>
        /// Create a new Options container object from which this TestAction object can be constructed.
        /// </summary>
        /// <returns>
        /// The <see cref="IOptionGroup"/>.
        /// </returns>
        private static IOptionGroup CreateNewOptions()
        {
            // Each key added below must match a key used by a property getter in this class or its
            // base, because those getters index the option dictionaries directly by these strings.
            var optionGroup = new OptionGroup(
                "ProcessDimensionAction", "Process Dimension", "Process an SSAS Dimension");
            // Defaults to an empty string, which the base validation reports as "No server
            // selected" until a value is set.
            optionGroup.Add(
                new StringOption(
                    "Server",
                    "Server",
                    "The SSAS Server on which to process the table.",
                    String.Empty));
            optionGroup.Add(
                new StringOption(
                    "DatabaseId",
                    "Database ID",
                    "The ID of the database containing the dimension to process",
                    String.Empty));

            // Defaults to empty, so ValidateSpecificParameters reports "No table selected" until a
            // table is chosen.
            optionGroup.Add(
                new StringOption("TableId", "Table ID", "The ID of the table to process", String.Empty));

            // Defaults to false, which makes CreateStatements generate a call to the ProcessTable
            // helper using ModernProcessMode names.
            optionGroup.Add(
                new BoolOption(
                    "IsPre1200Compatibility",
                    "Is Pre 1200 Compatibility",
                    "Details the compatibilty mode for the currently selected database and table",
                    false));

            // Stored under the key "ProcessMode", which is the key the inherited
            // ClassicProcessMode property reads.
            optionGroup.Add(
                new EnumOption<ClassicProcessMode>(
                    "ProcessMode",
                    "Process Mode",
                    "The type of processing that will occur for the selected table",
                    ClassicProcessMode.ProcessDefault));

            // Defaults to true; the value is passed straight through as the last argument of the
            // generated helper call.
            optionGroup.Add(
                new BoolOption(
                    "FailOnProcessFailure",
                    "Fail on Process Failure",
                    "Describes whether or not the action should fail if the process fails.",
                    true));

            return optionGroup;
        }
        
        /// <summary>
        ///     Gets valid item types
        /// </summary>
        public override SsasItemType ItemType
        {
            get
            {
                return SsasItemType.Table;
            }
        }

        /// <summary>
        /// Additional validation for a given action
        /// </summary>
        /// <param name="errors">
        /// The errors.
        /// </param>
        /// <param name="parameterProvider">
        /// The parameter Provider.
        /// </param>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            if (errors == null)
            {
                throw new ArgumentNullException("errors");
            }

            if (parameterProvider == null)
            {
                throw new ArgumentNullException("parameterProvider");
            }

            // The table id is resolved through the parameter provider and the action's UniqueId
            // rather than read from the option directly, so a value supplied as a parameter is the
            // one that gets checked. Null, empty and whitespace all count as missing.
            if (String.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.TableId)))
            {
                errors.Add("No table selected");
            }
        }

        public string TableId
        {
            get { return this.CreationParameters.StringOptions["TableId"]; }
            set { this.CreationParameters.StringOptions["TableId"] = value; }
        }

        public bool IsPre1200Compatibility
        {
            get { return this.CreationParameters.BoolOptions["IsPre1200Compatibility"]; }
            set { this.CreationParameters.BoolOptions["IsPre1200Compatibility"] = value; }
        }
        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Creates a sequence of CodeDom <see cref="CodeStatement"/> that represents this test step action's instructions sequence.
        /// </summary>
        /// <returns>
        /// Returns a sequence of CodeDom <see cref="CodeStatement"/> that represents this test step action's instructions sequence.
        /// </returns>
        /// <param name="container">
        /// The test Suite Container.
        /// </param>
        /// <param name="context">
        /// The context.
        /// </param>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Registers the assembly holding XmlaClient with the test suite container so that the
            // generated code, which calls into XmlaHelper, has that reference available.
            container.AddAssemblyReferenceFor(typeof(XmlaClient));

            string processMode;
            string objectTag;

            // For example, with the flag set and mode ProcessFull, the output is a call to
            // XmlaHelper.ProcessDimension with the string "ProcessFull". With the flag cleared,
            // the call is XmlaHelper.ProcessTable with the ModernProcessMode name.
            if (this.IsPre1200Compatibility)
            {
                processMode = Enum.GetName(typeof(ClassicProcessMode), this.ClassicProcessMode);
                objectTag = "ProcessDimension";
            }
            else
            {
                // Enum.GetName looks up the ModernProcessMode member whose underlying numeric
                // value equals that of the stored classic mode, so the name depends on how the two
                // enums' values line up.
                processMode = Enum.GetName(typeof(ModernProcessMode), this.ClassicProcessMode);
                objectTag = "ProcessTable";
            }

            // The argument order here is server, database id, table id, mode name and failure
            // flag. Server, DatabaseId, TableId and FailOnProcessFailure go through
            // GetParameterExpression, while the mode is embedded as a literal string.
            var xmlaExpression = new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(XmlaHelper)), objectTag),
                this.GetParameterExpression(() => this.Server),
                this.GetParameterExpression(() => this.DatabaseId),
                this.GetParameterExpression(() => this.TableId),
                new CodePrimitiveExpression(processMode),
                this.GetParameterExpression(() => this.FailOnProcessFailure));

            var expressionStatement = new CodeExpressionStatement(xmlaExpression);
            // The method yields exactly one statement; the XMLA processing happens only when the
            // generated test runs.
            yield return expressionStatement;
        }

        #endregion
    }
}
