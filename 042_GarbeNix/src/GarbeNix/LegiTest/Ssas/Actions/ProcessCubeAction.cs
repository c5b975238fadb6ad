/*
 * Defines a test-generation action that emits a call to XmlaHelper.ProcessCube for an SSAS cube.
 * The constructor hands the option group from DefineOptions to the base class. CubeId reads and
 * writes the "CubeId" entry that this group declares. ValidateSpecificParameters rejects a blank
 * resolved cube ID. CreateStatements turns the server, database ID, cube ID, process mode name and
 * failure flag into one generated statement, and adds the XmlaClient assembly reference that the
 * generated test needs to compile.
 */
namespace GarbeNix.LegiTest.Ssas.Actions
{
    #region Usings
    using System;
    using System.Collections.Generic;
    using System.CodeDom;
    using Core.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Ssas.Enums;
    using GarbeNix.LegiTest.Core.Schema;
    using Microsoft.AnalysisServices.Xmla;
    using GarbeNix.LegiTest.Ssas.Helpers;
    #endregion

    public class ProcessCubeAction : ProcessXmlaAction
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="ProcessCubeAction"/> class.
        /// </summary>
        public ProcessCubeAction() : base(UniqueActionTypeId, DefineOptions(), "Process Cube")
        {
            // Name gets the same title string that the base constructor receives, so both show the
            // same label.
            this.Name = ActionTitle;
            this.IconGeometry = @"M7.0550001,3.15 L13.908,3.15 13.908,11.74 C13.908,11.739 11.375,14 11.375,14 L2.7860001,14 2.7860001,5.4100001 3.268,4.98 3.839,5.5510001 3.839,12.947 11.375,12.947 11.375,5.4100001 5.5309999,5.4100001 7.0550001,3.8850002 z M2.5080001,0 C3.8940001,0 5.016,1.1230001 5.016,2.5080001 L5.016,2.8430001 5.0180001,2.8430001 5.8039999,2.0530002 5.8039999,3.3670002 4.6140001,4.5590001 3.4219999,3.3680001 3.4219999,2.0530002 4.21,2.842 4.21,2.5080001 C4.21,1.5690001 3.446,0.80700016 2.5080001,0.80700016 1.5700001,0.80700016 0.80799997,1.5690001 0.80799997,2.5080001 0.80799997,3.1350001 1.1520001,3.6770001 1.66,3.9720001 L1.1700001,4.625 C0.46799994,4.1810001 0,3.4000001 0,2.5080001 0,1.1230001 1.1240001,0 2.5080001,0 z";
        }
        #endregion

        #region Constants
        /// <summary>
        /// The display title of the action.
        /// </summary>
        internal const string ActionTitle = "Process Cube";

        /// <summary>
        /// Unique identifier of the action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("504BE684-6760-4D13-9FB5-B29620B968C3");
        #endregion

        #region Properties

        public override System.Collections.ObjectModel.Collection<ClassicProcessMode> ValidProcessModes
        {
            get
            {
                // A new collection is built on each read, so a caller that changes it does not
                // affect later reads; six classic modes are offered.
                return new System.Collections.ObjectModel.Collection<ClassicProcessMode>()
                {
                    ClassicProcessMode.ProcessClear,
                    ClassicProcessMode.ProcessData,
                    ClassicProcessMode.ProcessDefault,
                    ClassicProcessMode.ProcessDefrag,
                    ClassicProcessMode.ProcessFull,
                    ClassicProcessMode.ProcessIndexes
                };
            }
        }

        /// <summary>
        /// Defines all of the options and their metadata.
        /// </summary>
        /// <returns>The collection of option metadata</returns>
        private static IOptionGroup DefineOptions()
        {
            // The group holds the option metadata and defaults that back the properties read
            // through CreationParameters.
            var groups = new OptionGroup("ProcessCubeAction", ActionTitle, "Process an SSAS Cube");

            groups.Add(new StringOption("Server", "Server", "The SSAS Server on which to process the cube", string.Empty, false));
            // The "CubeId" key must match the StringOptions lookup in the CubeId property; the
            // empty default means an unconfigured action fails validation with "No cube selected".
            groups.Add(new StringOption("CubeId", "Cube ID", "The ID of the cube to process", string.Empty, false));
            groups.Add(new StringOption("DatabaseId", "Database ID", "The ID of the database containing the cube to process", string.Empty, false));
            // ProcessDefault is the mode used when none is chosen.
            groups.Add(new EnumOption<ClassicProcessMode>("ProcessMode", "Process Mode", "The type of processing that will occur for the selected table", ClassicProcessMode.ProcessDefault));
            
            // Defaults to true, so a failed process fails the action unless this is switched off.
            groups.Add(new BoolOption("FailOnProcessFailure", "Fail on Process Failure", "Describes whether or not the action should fail if the process fails.", true));
            
            return groups;
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Names come from lambdas through PropertyHelper, so renaming a property keeps
                // this list in step; only Server, DatabaseId and CubeId are listed.
                yield return PropertyHelper.GetPropertyName(() => Server);

                yield return PropertyHelper.GetPropertyName(() => DatabaseId);

                yield return PropertyHelper.GetPropertyName(() => CubeId);
            }
        }

        /// <summary>
        /// Gets the type of the item.
        /// </summary>
        public override SsasItemType ItemType
        {
            get { return SsasItemType.Cube; }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Validates the actions parameters.
        /// </summary>
        /// <param name="errors">The validation errors that have occurred.</param>
        /// <param name="parameterProvider">The parameter provider.</param>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            // Both arguments are checked before use, so a null fails with ArgumentNullException
            // rather than a later null dereference.
            if (errors == null)
            {
                throw new ArgumentNullException("errors");
            }

            if (parameterProvider == null)
            {
                throw new ArgumentNullException("parameterProvider");
            }

            // The cube ID is resolved through the parameter provider for this action's UniqueId,
            // so a parameterized value is checked, not only the stored option; null, empty or
            // whitespace-only values all count as missing. Server and DatabaseId are not checked
            // here.
            if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => CubeId)))
            {
                errors.Add("No cube selected");
            }
        }

        public string CubeId
        {
            get
            {
                // Reads the option declared under "CubeId" in DefineOptions; the key strings must
                // stay identical.
                return this.CreationParameters.StringOptions["CubeId"];
            }

            set
            {
                this.CreationParameters.StringOptions["CubeId"] = value;
            }
        }

        /// <summary>
        /// Creates the statements this action will write to the tests.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="context">The context of the current test generation.</param>
        /// <returns>
        /// The statements that will be output to the tests.
        /// </returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Add the XmlaClient assembly reference so they can compile the test
            container.AddAssemblyReferenceFor(typeof(XmlaClient));

            // Create a reference to the xmla processor
            CodeMethodInvokeExpression exp = new CodeMethodInvokeExpression(new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(XmlaHelper)), "ProcessCube"),
                        this.GetParameterExpression(() => this.Server),
                        this.GetParameterExpression(() => this.DatabaseId),
                        this.GetParameterExpression(() => this.CubeId),
                        new CodePrimitiveExpression(Enum.GetName(typeof(ClassicProcessMode), this.ClassicProcessMode)),
                        this.GetParameterExpression(() => this.FailOnProcessFailure));

            // Because this method is an iterator, the assembly reference is added only once
            // enumeration starts. The process mode goes out as a literal enum name through
            // Enum.GetName, for example ProcessFull becomes the string "ProcessFull", while the
            // other four arguments use parameter expressions.
            yield return new CodeExpressionStatement(exp);
        }
        #endregion
    }
}
