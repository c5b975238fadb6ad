/*
 * Defines a test action that processes an SSAS database. Its options (server, database ID, process
 * mode, a pre-1200 compatibility flag and a fail-on-failure flag) are built once by CreateOptions
 * and handed to the base class, and properties here read back from that option bag. At generation
 * time CreateStatements turns those settings into one statement that calls
 * XmlaHelper.ProcessDatabase. So the processing happens when the generated test runs, not when
 * this action is built.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Microsoft.AnalysisServices.Xmla;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Ssas.Enums;
using GarbeNix.LegiTest.Ssas.Helpers;

namespace GarbeNix.LegiTest.Ssas.Actions
{
    public class ProcessDatabaseAction : ProcessXmlaAction
    {
        internal const string ActionDisplayName = "Process Database";

        /// <summary>
        /// Fixed identifier passed to the base constructor as this action's type id, so every
        /// instance shares it.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("CA6B83BF-E8E3-4B61-9C7C-567FA9DD06A2");

        /// <summary>
        /// The base receives a fresh option group from CreateOptions, so each instance gets its own
        /// option values.
        /// </summary>
        public ProcessDatabaseAction()
            : base(UniqueActionTypeId, CreateOptions(), "Process Database")
        {
            Name = ActionDisplayName;
            IconGeometry =
                "M12.959,9.9540001 L11.48,10.796 11.48,12.77 12.959,11.926 z M9.1499994,9.9540001 L9.1499994,11.926 10.627,12.769 10.627,10.796 z M11.053999,8.0360001 L13.813,9.4680003 13.813,12.421 11.053999,14 8.2959995,12.421 8.2959995,9.4680003 z M2.8129997,4.6010003 L4.0779996,5.8640003 4.0769997,7.5410004 4.0769997,11.597 C4.1609993,11.863 5.1469996,12.503 6.9939996,12.553 L6.9939996,13.176 8.1269997,13.824 C7.8319995,13.856 7.5269995,13.872 7.2139996,13.872 4.6789994,13.872 2.7669997,12.872 2.7669997,11.612 L2.7669997,4.6620002 z M7.2149996,1.2700005 C9.7199996,1.2700005 11.720999,2.2450004 11.720999,3.4870005 L11.720999,6.9150003 11.053999,6.5690001 10.413,6.9020002 10.414999,4.8020003 C9.6539996,5.2310002 8.5209995,5.5070002 7.2149996,5.5070002 6.6689996,5.5070002 6.1539996,5.4400003 5.6749995,5.3380003 L7.1049995,3.9070001 7.1049995,1.276 C7.1419995,1.2750001 7.1769996,1.2700005 7.2149996,1.2700005 z M2.5079994,0 C3.8919997,0 5.0159996,1.1230001 5.0159996,2.5080004 L5.0159996,2.8430004 5.8029995,2.0530005 5.8029995,3.3670001 4.6129994,4.5590003 3.4209995,3.368 3.4209995,2.0530005 4.2089996,2.8420005 4.2089996,2.5080004 C4.2089996,1.5690002 3.4449997,0.80700016 2.5079994,0.80700016 1.5689993,0.80700016 0.80699968,1.5690002 0.80699968,2.5080004 0.80699968,3.1350002 1.1509995,3.677 1.6579995,3.9720001 L1.1689997,4.6250002 C0.46699953,4.1810002 0,3.4000001 0,2.5080004 0,1.1230001 1.1219997,0 2.5079994,0 z";
        }

        /// <summary>
        /// A new collection is built on every read, so callers changing it do not affect later
        /// reads; only these three modes are offered for a database.
        /// </summary>
        public override Collection<ClassicProcessMode> ValidProcessModes
        {
            get
            {
                return new Collection<ClassicProcessMode>
                           {
                               ClassicProcessMode.ProcessClear,
                               ClassicProcessMode.ProcessDefault,
                               ClassicProcessMode.ProcessFull
                           };
            }
        }

        /// <summary>
        /// The keys given here ("IsPre1200Compatibility" and the others) are the same strings that
        /// properties use to index CreationParameters, so renaming one side alone would break the
        /// lookup.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            var options = new OptionGroup("ProcessDatabaseAction", ActionDisplayName, "Process an SSAS Database");
            options.Add(
                new StringOption("Server", "Server", "The SSAS Server on which to process the database", string.Empty));
            options.Add(
                new StringOption("DatabaseId", "Database ID", "The ID of the database to process", string.Empty));
            // Defaults to ProcessDefault when the user picks nothing.
            options.Add(new EnumOption<ClassicProcessMode>("ProcessMode", "Process Mode",
                                                           "The type of processing that will occur for the selected table",
                                                           ClassicProcessMode.ProcessDefault));
            options.Add(new BoolOption("IsPre1200Compatibility", "Is Pre 1200 Compatibility",
                                       "Details the compatibilty mode for the currently selected database and table",
                                       false));
            // Defaults to true, so a processing failure fails the test unless the user turns this
            // off.
            options.Add(new BoolOption("FailOnProcessFailure", "Fail on Process Failure",
                                       "Describes whether or not the action should fail if the process fails.",
                                       true));
            return options;
        }

        /// <summary>
        /// Only Server and DatabaseId are listed; the lambdas yield the property names from the
        /// code itself, so the list follows a rename.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => Server);
                yield return PropertyHelper.GetPropertyName(() => DatabaseId);
            }
        }

        public override SsasItemType ItemType
        {
            get
            {
                return SsasItemType.Database;
            }
        }

        /// <summary>
        /// Stored in the shared option bag rather than a field, so it stays in step with the
        /// "IsPre1200Compatibility" option from CreateOptions.
        /// </summary>
        public bool IsPre1200Compatibility
        {
            get
            {
                return CreationParameters.BoolOptions["IsPre1200Compatibility"];
            }
            set
            {
                CreationParameters.BoolOptions["IsPre1200Compatibility"] = value;
            }
        }

        /// <summary>
        /// Nothing beyond the base class's checks is validated for this action.
        /// </summary>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            return;
        }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container,
            IGenerationContext context)
        {
            // The mode name comes from ClassicProcessMode for pre-1200 databases and is looked up
            // in ModernProcessMode otherwise. It is then written into the generated code as a
            // fixed string literal, unlike the other arguments.
            var processMode = IsPre1200Compatibility ? Enum.GetName(typeof(ClassicProcessMode), ClassicProcessMode) : Enum.GetName(typeof(ModernProcessMode), ClassicProcessMode);

            // The generated code calls into the XMLA client library, so the test suite must
            // reference that assembly for the output to compile.
            container.AddAssemblyReferenceFor(typeof(XmlaClient));

            // Builds the call XmlaHelper.ProcessDatabase(server, databaseId, modeName, isPre1200,
            // failOnProcessFailure). The argument order here must match that method's parameter
            // list.
            var expr = new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(XmlaHelper)), "ProcessDatabase"),
                GetParameterExpression(() => Server), 
                GetParameterExpression(() => DatabaseId),
                new CodePrimitiveExpression(processMode),
                GetParameterExpression(() => IsPre1200Compatibility),
                GetParameterExpression(() => FailOnProcessFailure)
                );

            // Exactly one statement is produced for this action.
            yield return new CodeExpressionStatement(expr);
        }
    }
}
