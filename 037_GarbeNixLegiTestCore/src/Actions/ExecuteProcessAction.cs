/*
 * Defines a test step that runs an external executable and can record its exit code in the test
 * resources. Its settings live in an option group built once in the constructor, and each public
 * property reads and writes that group by key. When code is generated, CreateStatements emits
 * CodeDOM statements that set the process start info from these parameters, start the process and
 * wait for it to exit. If a resource key is set, the generated code also stores the exit code as
 * an Int64. GeneratedTestResources declares that resource under the same condition, so the two
 * must be kept in step.
 */
using System.CodeDom;
using System.Collections.Generic;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using System;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class ExecuteProcessAction : TestStepAction
    {
        /// <summary>
        /// Fixed identifier passed to the base constructor as this action's type id, so it must
        /// stay constant.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("3FB64C3F-85C0-48E8-8728-D35FBCDB7C1E");

        internal const String ActionName = "Execute Process";

        #region Constructors

        /// <summary>
        /// The default option group is built before the body runs, so the property accessors below
        /// can rely on every key existing.
        /// </summary>
        public ExecuteProcessAction() :base(UniqueActionTypeId, CreateDefaultParameters())
        {
            Name = ActionName;

            TestCategory = MiscellaneousTestCategory.Instance;

            IconGeometry = "M7.1929998,9.7829999 L10.648,9.7829999 10.648,10.651 7.1929998,10.651 z M3.3539999,5.9289999 L6.9039997,7.5539999 6.9039997,8.3370001 3.3539999,9.97 3.3539999,8.9769998 5.8279998,7.9230001 3.3539999,6.9200001 z M4.3479998,2.5799999 L12.421,2.5799999 12.461,2.5799999 C12.865,2.5799999 13.216,2.7210002 13.482,2.9879999 13.912,3.4169998 13.911,3.8790002 13.91,4.053 L13.91,12.388 C13.911,12.563 13.912,13.092 13.483,13.522 13.179,13.825 12.786,14 12.401,14 L1.7950001,14 C1.5339999,14 0.99199963,13.9 0.6159997,13.522 0.28200006,13.189 0.090999603,12.771 0.090999603,12.374 L0.090999603,7.944 1.3409996,6.694 1.3409996,12.374 C1.3409996,12.397 1.3699999,12.508 1.5019999,12.64 1.5639997,12.702 1.7219996,12.747 1.7950001,12.75 L12.401,12.75 C12.423,12.75 12.507,12.73 12.598,12.639 12.651,12.586 12.661,12.51 12.66,12.388 L12.66,4.046 C12.661,3.9580002 12.661,3.934 12.596,3.8699999 12.583,3.8559999 12.556,3.8299999 12.421,3.8299999 L4.2029998,3.8299999 4.8999999,3.132 z M0,0 L3.1329999,3.132 0,6.267 z";
        }

        private static IOptionGroup CreateDefaultParameters()
        {
            // Each option name added here is also the dictionary key the matching property uses,
            // so a rename must be made in both places.
            var parameters = new OptionGroup("ExecuteProcess", "Execute process", "Execute a process and put the result into the test resources");
            
            parameters.Add(new FileOption("Executable", "Executable", "The file name of the executable to run", String.Empty, false));
            parameters.Add(new StringOption("Arguments", "Arguments", "The arguments to pass to the executable", String.Empty, true));

            parameters.Add(new BoolOption("HideCommandWindow", "Hide Command Window", "Specifies whether the command window will be hidden when the Execute Process action runs", false));

            // Do allow for no result to be stored...
            parameters.Add(new GeneratedResourceKeyOption("TargetResourceKey",
                                                           "Resource key",
                                                           "The key to give to the process exit code placed in the test resources",
                                                           emptyOrNullAllowed: true));

            return parameters;
        }

        #endregion Constructors

        /// <summary>
        /// Lists only Executable and Arguments, so HideCommandWindow and TargetResourceKey are not
        /// offered for parameterization.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => Executable);
                yield return PropertyHelper.GetPropertyName(() => Arguments);
            }
        }

        /// <summary>
        /// Checks the value the parameter provider resolves for this step's UniqueId rather than
        /// the stored Executable property. A null, empty or whitespace-only value adds the single
        /// error "No executable selected". Arguments and the resource key are not checked.
        /// </summary>
        protected override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            var validationResult = ValidationResultFactory.Create(errors =>
                                                                  {
                                                                      if( String.IsNullOrWhiteSpace(
                                                                           parameterProvider.GetTypedParameter<string>(UniqueId, 
                                                                                                                   () => Executable)) )
                                                                      {
                                                                          errors.Add("No executable selected");
                                                                      }
                                                                  });


            return validationResult;
        }

        #region Public Properties

        /// <summary>
        /// Reads and writes the "Executable" entry of CreationParameters.StringOptions, which
        /// becomes the generated StartInfo.FileName.
        /// </summary>
        public String Executable
        {
            get { return CreationParameters.StringOptions["Executable"]; }
            set { CreationParameters.StringOptions["Executable"] = value; }
        }

        public String Arguments
        {
            get { return CreationParameters.StringOptions["Arguments"]; }
            set { CreationParameters.StringOptions["Arguments"] = value; }
        }

        /// <summary>
        /// Stored under "HideCommandWindow" in BoolOptions and emitted as StartInfo.CreateNoWindow.
        /// </summary>
        public Boolean HideCommandWindow
        {
            get { return CreationParameters.BoolOptions["HideCommandWindow"]; }
            set { CreationParameters.BoolOptions["HideCommandWindow"] = value; }
        }

        /// <summary>
        /// This property will query the HideCommandWindow to determine if the Useshell properties should be set to true
        /// </summary>
        public Boolean UseShellExecute
        {
            // Always the inverse of HideCommandWindow. For example, hiding gives CreateNoWindow
            // true and UseShellExecute false, which System.Diagnostics.Process needs before it
            // honours CreateNoWindow.
            get { return !HideCommandWindow; }
        }

        /// <summary>
        /// An empty or null value means no exit code is stored and no resource is declared.
        /// </summary>
        public String TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        #endregion Public Properties

        #region ICodeDomProvider

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Only context is used afterwards, for its TestResources, but both arguments are
            // required.
            if (container == null)
                throw new ArgumentNullException("container");
            if (context == null)
                throw new ArgumentNullException("context");

            // Every generated statement refers to this variable name, and the same name is passed
            // to the using helper below, so the two must match.
            var processName = new CodeVariableReferenceExpression("process");

            var startInfo = new CodePropertyReferenceExpression(processName, "StartInfo");
            // Each value comes from GetParameterExpression rather than being inlined, so the
            // generated code gets whatever expression that method builds for the property.
            CodeStatement fileNameAssignment = new CodeAssignStatement(new CodePropertyReferenceExpression(startInfo, "FileName"), GetParameterExpression(() => Executable));
            var argumentsAssignment = new CodeAssignStatement(new CodePropertyReferenceExpression(startInfo, "Arguments"), GetParameterExpression(() => Arguments));
            var commandWindowAssignment = new CodeAssignStatement(new CodePropertyReferenceExpression(startInfo, "CreateNoWindow"), GetParameterExpression(() => HideCommandWindow));
            var shelEexecuteAssignment = new CodeAssignStatement(new CodePropertyReferenceExpression(startInfo, "UseShellExecute"), GetParameterExpression(() => UseShellExecute));


            // Start is emitted after all four StartInfo assignments, because the process reads its
            // start info when it starts.
            var callStart = new CodeExpressionStatement(new CodeMethodInvokeExpression(processName, "Start"));
            // WaitForExit comes before any ExitCode read, because Process.ExitCode throws while
            // the process is still running.
            var callWaitForExit = new CodeExpressionStatement(new CodeMethodInvokeExpression(processName, "WaitForExit"));

            CodeStatement[] statements;
            // Uses the same IsNullOrEmpty test as GeneratedTestResources, so the generated store
            // exists exactly when the resource is declared.
            if (!String.IsNullOrEmpty(TargetResourceKey))
            {
                // Process.ExitCode is an int. Casting it to Int64 matches the Int64 type declared
                // for the resource.
                var lastStatement = context.TestResources.Store(TargetResourceKey,
                                                                new CodeCastExpression(typeof (Int64),
                                                                                       new CodePropertyReferenceExpression(processName,
                                                                                                                           "ExitCode")));
                statements = new[]
                                 {
                                     fileNameAssignment,
                                     argumentsAssignment,
                                     commandWindowAssignment,
                                     shelEexecuteAssignment,
                                     callStart,
                                     callWaitForExit,
                                     lastStatement
                                 };
            }
            else
            {
                // Same sequence without the final store, so the process still runs and is waited
                // on.
                statements = new[]
                                 {
                                     fileNameAssignment,
                                     argumentsAssignment,
                                     commandWindowAssignment,
                                     shelEexecuteAssignment,
                                     callStart,
                                     callWaitForExit
                                 };
            }

            // Passes the Process type, the variable name, a new Process() creation expression, the
            // "Create the process" text and the statement array to CodeDomHelpers.UsingStatement,
            // which returns the resulting statements.
            return CodeDomHelpers.UsingStatement(typeof(System.Diagnostics.Process), processName.VariableName, 
                new CodeObjectCreateExpression(typeof(System.Diagnostics.Process)), "Create the process", statements);
        }

        #endregion ICodeDomProvider

        #region ILegiTestAsset

        /// <summary>
        /// Yields an empty sequence, as this action depends on no other assets by id.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Yields at most one resource: the exit code under TargetResourceKey, typed Int64
                // and labelled "Integer".
                if (!String.IsNullOrEmpty(TargetResourceKey))
                    yield return new TestResource(this, TargetResourceKey, typeof(Int64).FullName, "Integer");
            }
        }

        #endregion ILegiTestAsset
    }
}
