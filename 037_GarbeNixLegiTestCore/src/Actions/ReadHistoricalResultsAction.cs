using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Xml.Linq;

using JetBrains.Annotations;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.HostIntegration;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Retrieves a result which was recorded previously and stores it in the test resources.
    /// </summary>
    public class ReadHistoricalResultsAction : TestStepAction
    {
        /// <summary>
        /// The unique action type id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("48F14DAF-D6B0-4D09-B766-E5EBFB9AEDF7");

        /// <summary>
        /// The default name of the action.
        /// </summary>
        internal static string DefaultName = Strings.ReadHistoricalResultsAction_DefaultName_Read_Historical_Results;

        /// <summary>
        /// Initializes a new instance of the ReadHistoricalResultsAction class.
        /// </summary>
        public ReadHistoricalResultsAction()
            : base(UniqueActionTypeId, CreateOptions())
        {
            Name = DefaultName;
            TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry =
                "M69.232,21.629999 C71.063001,21.629999 72.863001,21.768999 74.624001,22.025999 L74.624001,53.375 94.996,53.375 C95.360001,55.115999 95.554001,56.919001 95.554001,58.768 95.554001,60.615999 95.360001,62.419001 94.996,64.159998 L63.839001,64.159998 63.839001,22.028 C65.600001,21.770999 67.399001,21.629999 69.232,21.629999 z M69.231001,0 C101.689,0 128,26.311999 128,58.768 128,91.225 101.689,117.537 69.231001,117.537 L69.231001,106.722 C95.672001,106.722 117.184,85.210001 117.184,58.768 117.184,32.326999 95.672001,10.815 69.231001,10.815001 42.790001,10.815 21.271,32.322999 21.271,58.764997 L31.762001,48.226 31.762001,65.742998 15.889,81.615999 0,65.742998 0.0019989014,48.226 10.487,58.764997 C10.487,26.307999 36.773001,0 69.231001,0 z";
        }

        private const string DefaultValueResourceItemName = "DefaultValueResourceBagItem";
        private static OptionGroup CreateOptions()
        {
            // The option names here are the keys used by the property accessors below. Renaming
            // one breaks that accessor and any saved actions that use the old key.
            return new OptionGroup("ReadHistoricalResults", Strings.ReadHistoricalResultsAction_CreateOptions_Read_historical_results, Strings.ReadHistoricalResultsAction_CreateOptions_Load_a_result_from_a_previous_execution)
            {
                new GuidOption("AssertUniqueId", Strings.ReadHistoricalResultsAction_CreateOptions_Assert_unique_ID, Strings.ReadHistoricalResultsAction_CreateOptions_The_ID_of_the_assert_from_which_to_load_the_value),
                new StringOption("AssertValueTypeName", Strings.ReadHistoricalResultsAction_CreateOptions_Assert_value_type_name, Strings.ReadHistoricalResultsAction_CreateOptions_The_type_name_of_the_assert_value_to_load, string.Empty),
                new GeneratedResourceKeyOption("TargetResourceKey", Strings.ReadHistoricalResultsAction_CreateOptions_Resource_key, Strings.ReadHistoricalResultsAction_CreateOptions_The_key_to_give_to_the_loaded_value_in_the_test_resources, false),
                new EnumOption<HistoricalResultsMode>("RetrievalMode", "Retrieval Mode", "Determines the retrieval mode", HistoricalResultsMode.LastRun),
                new Int32Option("NumberOfRuns", "Number Of Runs", "Determines the test run from which a result will be retrieved", 1),
                new StringOption("StartDate", "Start Date", "The beginning of the date range used to determine the test run from which a result will be retrieved", DateTimeHelper.ThisMorningUtc().ToString(CultureInfo.InvariantCulture)),
                new StringOption("EndDate", "End Date", "The end of the date range used to determine the test run from which a result will be retrieved", DateTime.UtcNow.ToString(CultureInfo.InvariantCulture)),
                new EnumOption<ComparableValueSource>("DefaultValueSource", "Default Value Source", "Whether to use a static value or a resource to compare against", ComparableValueSource.StaticValue),
                new StringOption("DefaultResultValue", "Default Result Value", "The default value to use when none can be retrieved", string.Empty, true),
                new StringOption(DefaultValueResourceItemName, "Default Value Resource Item", "A resource item to be used if no result is retrieved", string.Empty, true),
            };
        }

        /// <summary>
        /// Creates a WPF user control capable of editing this action's state.
        /// </summary>
        /// <seealso cref="TestStepAction(Guid, IOptionGroup)">TestStepAction constructor</seealso>
        /// <returns>An instance of a WPF user control.</returns>
        public override ElementEditor CreateUserEditorControl()
        {
            return new ReadHistoricalResultsEditor(this);
        }

        /// <summary>
        /// Determine if the action parameters are valid by returning a list of errors in IValidationResult
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to suppress any error here.")]
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // Errors are collected rather than thrown, so one call reports every configuration
            // problem at once.
            return ValidationResultFactory.Create(errors =>
            {
                // The suite may be null when the action is not inside a suite. The server URL
                // check at the end is then skipped instead of failing.
                var effectiveSuite = this.EffectiveOwningSuite();
                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_No_target_resource_key_selected);
                }

                if (AssertUniqueId == Guid.Empty)
                {
                    errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_No_assert_selected);
                }

                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_Target_Resource_Key_is_not_defined);
                }

                switch (RetrievalMode)
                {
                    case HistoricalResultsMode.PreviousRun:
                        if (NumberOfRuns < 1)
                        {
                            errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_Number_Of_Runs_must_be_greater_than_zero);
                        }

                        break;

                    case HistoricalResultsMode.RunBetween:
                        // Both bounds are parsed with the same helper the generated code uses.
                        // Equal dates are rejected because the range must have positive length.
                        // For example, a start and end of the same instant adds an error.
                        if (StartDate.CreateUtcDateTime() >= EndDate.CreateUtcDateTime())
                        {
                            errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_Start_Date_must_be_before_End_Date);
                        }

                        break;
                }

                // Conversion is only tried for a non-blank static default. A blank value, or a
                // default taken from a resource, is not checked here.
                if (DefaultValueSource == ComparableValueSource.StaticValue && !string.IsNullOrWhiteSpace(DefaultResultValue))
                {
                    // This mirrors the type resolution in CreateStatements, so validation tests
                    // the same converter that the generated code will use.
                    var resolvedType = Type.GetType(AssertValueTypeName, false) ?? typeof(object);

                    try
                    {
                        var converter = TypeDescriptor.GetConverter(resolvedType);
                        // The converted value is discarded. Only the exceptions matter, and each
                        // one becomes a validation error instead of escaping from validation.
                        var targetValue = converter.ConvertFromString(DefaultResultValue);
                    }
                    catch (InvalidCastException)
                    {
                        errors.Add(string.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultResultValue, resolvedType));
                    }
                    catch (OverflowException)
                    {
                        errors.Add(string.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultResultValue, resolvedType));
                    }
                    catch (NotSupportedException)
                    {
                        errors.Add(string.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, DefaultResultValue, resolvedType));
                    }
                    catch (Exception ex)
                    {
                        errors.Add(string.Format(CultureInfo.CurrentCulture, Strings.ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1_____2_, DefaultResultValue, resolvedType, ex.Message));
                    }
                }

                if (effectiveSuite != null && string.IsNullOrWhiteSpace(effectiveSuite.EffectiveServerUrl))
                {
                    errors.Add(Strings.ReadHistoricalResultsAction_ValidateParameters_Missing_LegiTest_Server_url__Check_server_integration_configuration_);
                }
            });
        }

        /// <summary>
        /// Gets or sets the name of the assert to be run.
        /// </summary>
        /// <value>
        /// The name of the assert.
        /// </value>
        [CanBeNull]
        public string AssertionName { get; set; }

        /// <summary>
        /// Gets or sets the type of the assert value to be loaded.
        /// </summary>
        /// <value>
        /// The type of the assert value to load.
        /// </value>
        public string AssertValueTypeName
        {
            get { return CreationParameters.StringOptions["AssertValueTypeName"]; }
            set { CreationParameters.StringOptions["AssertValueTypeName"] = value; }
        }

        /// <summary>
        /// Gets or sets the target resource to which the value will be stored after the value is loaded.
        /// </summary>
        /// <value>
        /// The target resource key.
        /// </value>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <summary>
        /// Gets or sets the loading mode.
        /// </summary>
        /// <value>
        /// The mode.
        /// </value>
        public HistoricalResultsMode RetrievalMode
        {
            get { return CreationParameters.EnumOptions<HistoricalResultsMode>()["RetrievalMode"]; }
            set { CreationParameters.EnumOptions<HistoricalResultsMode>()["RetrievalMode"] = value; }
        }

        /// <summary>
        /// Gets or sets the number of runs back the value will be requested if <see cref="RetrievalMode"/> is <see cref="HistoricalResultsMode.PreviousRun"/>
        /// </summary>
        /// <value>
        /// The number of runs.
        /// </value>
        /// <see cref="RetrievalMode"/>
        public int NumberOfRuns
        {
            get { return CreationParameters.Int32Options["NumberOfRuns"]; }
            set { CreationParameters.Int32Options["NumberOfRuns"] = value; }
        }

        /// <summary>
        /// Gets or sets the start date for the run period if <see cref="RetrievalMode"/> is <see cref="HistoricalResultsMode.RunBetween"/>
        /// </summary>
        /// <value>
        /// The start date.
        /// </value>
        public string StartDate
        {
            get { return CreationParameters.StringOptions["StartDate"]; }
            set { CreationParameters.StringOptions["StartDate"] = value; }
        }

        /// <summary>
        /// Gets or sets the end date for the run period.
        /// </summary>
        /// <value>
        /// The end date.
        /// </value>
        public string EndDate
        {
            get { return CreationParameters.StringOptions["EndDate"]; }
            set { CreationParameters.StringOptions["EndDate"] = value; }
        }

        /// <summary>
        /// Gets or sets the default value source (either static value or resource key).
        /// </summary>
        /// <value>
        /// The default value source.
        /// </value>
        public ComparableValueSource DefaultValueSource
        {
            get { return CreationParameters.EnumOptions<ComparableValueSource>()["DefaultValueSource"]; }
            set { CreationParameters.EnumOptions<ComparableValueSource>()["DefaultValueSource"] = value; }
        }

        /// <summary>
        /// Gets or sets the default static value.
        /// </summary>
        /// <value>
        /// The default result value.
        /// </value>
        public string DefaultResultValue
        {
            get { return CreationParameters.StringOptions["DefaultResultValue"]; }
            set { CreationParameters.StringOptions["DefaultResultValue"] = value; }
        }

        /// <summary>
        /// Gets or sets the default resource key.
        /// </summary>
        /// <value>
        /// The default resource key.
        /// </value>
        public string DefaultValueResourceKey
        {
            get { return CreationParameters.StringOptions[DefaultValueResourceItemName]; }
            set { CreationParameters.StringOptions[DefaultValueResourceItemName] = value; }
        }

        /// <summary>
        /// Gets or sets the unique ID of the assert to be executed.
        /// </summary>
        /// <value>
        /// The unique ID of the assert.
        /// </value>
        public Guid AssertUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()["AssertUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["AssertUniqueId"] = value; }
        }

        /// <summary>
        /// Creates the behavior statements in CodeDOM.
        /// </summary>
        /// <param name="container">The container holding the test.</param>
        /// <param name="context">The generation context.</param>
        /// <returns>
        /// An enumerable of CodeDOM statements.
        /// </returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Checked eagerly here, but because this method is an iterator the check only runs
            // once enumeration starts, not when CreateStatements is called.
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // Create client
            yield return new CodeVariableDeclarationStatement(
                typeof(ILegiTestApiClient),
                "client",
                new CodeMethodInvokeExpression(
                    new CodeTypeReferenceExpression(typeof(ApiClientFactory)),
                    "Create",
                    ParameterProvider.FieldReference,
                    new CodePrimitiveExpression(false)));
            // The generated code fails fast with a WebException when the server cannot be reached,
            // before any assert lookup, so a connectivity problem is never mistaken for a missing
            // result and silently replaced by the default value.
            yield return new CodeConditionStatement(
                new CodeBinaryOperatorExpression(
                    new CodeMethodInvokeExpression(
                        new CodeVariableReferenceExpression("client"),
                        "VerifyConnectivity"),
                    CodeBinaryOperatorType.ValueEquality,
                    new CodePrimitiveExpression(false)),
                new CodeThrowExceptionStatement(
                    new CodeObjectCreateExpression(
                        typeof(WebException),
                        new CodePrimitiveExpression(Strings.ReadHistoricalResultsAction_CreateStatements_Unable_to_establish_connection_with_LegiTest_Server))));

            // Execute assert
            yield return new CodeSnippetStatement(string.Empty);
            // The assert id is emitted as a string literal and parsed back by the Guid
            // constructor, because CodeDOM has no primitive expression for a Guid value.
            yield return new CodeVariableDeclarationStatement(
                typeof(Guid),
                "assertUniqueId",
                new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(AssertUniqueId.ToString())));
            // The argument list depends on RetrievalMode: only the assert id for LastRun, the id
            // plus NumberOfRuns for PreviousRun, and the id plus two UTC dates for RunBetween.
            // Each shape must match an overload of ReadHistoricalResult on the client.
            var invokeMethodExpression = new CodeMethodInvokeExpression(
                new CodeVariableReferenceExpression("client"),
                "ReadHistoricalResult",
                new CodeVariableReferenceExpression("assertUniqueId"));

            switch (this.RetrievalMode)
            {
                case HistoricalResultsMode.PreviousRun:
                    invokeMethodExpression.Parameters.Add(new CodePrimitiveExpression(this.NumberOfRuns));
                    break;

                // The dates stay strings in the generated code and are converted by DateTimeHelper
                // when the test runs. Validation uses the same helper, so both sides read the
                // stored text the same way.
                case HistoricalResultsMode.RunBetween:
                    invokeMethodExpression.Parameters.Add(
                        new CodeMethodInvokeExpression(
                            new CodeTypeReferenceExpression(typeof(DateTimeHelper)),
                            "CreateUtcDateTime",
                            new CodePrimitiveExpression(this.StartDate)));
                    invokeMethodExpression.Parameters.Add(
                        new CodeMethodInvokeExpression(
                            new CodeTypeReferenceExpression(typeof(DateTimeHelper)),
                            "CreateUtcDateTime",
                            new CodePrimitiveExpression(this.EndDate)));
                    break;
            }

            // Load the results
            yield return new CodeVariableDeclarationStatement(
                typeof(TestAssertModel),
                "result",
                invokeMethodExpression);

            // A null result means no recorded value was found. The true branch stores the default,
            // and the false branch stores the deserialized recorded value under the same
            // TargetResourceKey. Every run therefore defines the resource.
            var loadResultStatement = new CodeConditionStatement(
                new CodeBinaryOperatorExpression(new CodeVariableReferenceExpression("result"), CodeBinaryOperatorType.ValueEquality, new CodePrimitiveExpression(null)));
            switch (this.DefaultValueSource)
            {
                case ComparableValueSource.Resource:
                    // Whether the default resource exists is decided at generation time against
                    // the owning suite. If it is missing, the generated code stores null rather
                    // than indexing a key that would not be there at run time.
                    if (this.DefaultResourceExists())
                    {
                        loadResultStatement.TrueStatements.Add(context.TestResources.Store(TargetResourceKey, context.TestResources.Indexer(DefaultValueResourceKey)));
                    }
                    else
                    {
                        loadResultStatement.TrueStatements.Add(context.TestResources.Store(TargetResourceKey, new CodePrimitiveExpression(null)));
                    }

                    break;
                case ComparableValueSource.StaticValue:
                    // The type is resolved now, with throwOnError false and a fallback to object.
                    // An unknown or empty type name therefore emits typeof(object) instead of
                    // failing generation.
                    Type resolvedType = Type.GetType(AssertValueTypeName, false) ?? typeof(object);

                    // Resolve the default value using the type converter
                    loadResultStatement.TrueStatements.Add(
                        new CodeVariableDeclarationStatement(
                            typeof(TypeConverter),
                            "converter",
                            new CodeMethodInvokeExpression(
                                new CodeTypeReferenceExpression(typeof(TypeDescriptor)),
                                "GetConverter",
                                new CodeTypeOfExpression(resolvedType))));
                    // The static default is converted from its string when the test runs, not at
                    // generation. A value that cannot be converted throws only on the run where no
                    // historical result exists. ValidateParameters runs the same conversion ahead
                    // of time to report this.
                    loadResultStatement.TrueStatements.Add(
                        context.TestResources.Store(
                            TargetResourceKey,
                            new CodeMethodInvokeExpression(
                                new CodeVariableReferenceExpression("converter"),
                                "ConvertFromString",
                                new CodePrimitiveExpression(DefaultResultValue))));
                    break;
            }

            loadResultStatement.FalseStatements.Add(
                context.TestResources.Store(
                    TargetResourceKey,
                    new CodeMethodInvokeExpression(
                        new CodeTypeReferenceExpression(typeof(SerializationHandler)),
                        "Deserialize",
                        new CodePropertyReferenceExpression(
                            new CodeVariableReferenceExpression("result"),
                            "ActualResult"),
                        new CodePropertyReferenceExpression(
                            new CodeVariableReferenceExpression("result"),
                            "ActualObjectType"))));

            yield return loadResultStatement;
        }

        /// <summary>
        /// Gets the Ids of any assets needed by this action when not inside a suite.
        /// </summary>
        /// <returns>
        /// The asset Ids.
        /// </returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Gets a type name of the value.
        /// </summary>
        private static string ResolveResultTypeName(string typeName)
        {
            // The type name is mapped to the name advertised for the generated resource. Every
            // grid implementation is reported as IGrid so consumers see one grid type. Any
            // unresolved name, or a loading failure caught below, falls back to object.
            try
            {
                // Unlike CreateStatements, this lookup uses the overload that returns null on a
                // missing type. Errors from loading assemblies are caught below rather than
                // reaching the caller.
                var resolvedType = Type.GetType(typeName);
                if (resolvedType != null)
                {
                    if (typeof(IGrid).IsAssignableFrom(resolvedType))
                    {
                        return typeof(IGrid).FullName;
                    }

                    return resolvedType.FullName;
                }
            }
            catch (BadImageFormatException)
            {
            }
            catch (IOException)
            {
            }
            catch (TypeLoadException)
            {
            }
            catch (TargetInvocationException)
            {
            }

            return typeof(object).FullName;
        }

        /// <summary>
        /// Checks whether the default resource exists.
        /// </summary>
        /// <returns>Indicates whether the default resource exists.</returns>
        private bool DefaultResourceExists()
        {
            var suite = this.EffectiveOwningSuite();
            if (suite == null)
            {
                return false;
            }

            // Resource keys are matched exactly and are case-sensitive. A blank key never counts
            // as existing, even if some resource has a blank key.
            return !string.IsNullOrWhiteSpace(DefaultValueResourceKey) && suite.GetAllTestResources().Any(x => x.ResourceKey == DefaultValueResourceKey);
        }

        /// <summary>
        /// Gets a list of generated resources.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Exactly one resource is advertised, keyed by TargetResourceKey. Its type comes
                // from the configured type name, not from the value actually stored at run time.
                yield return new TestResource(
                    this,
                    TargetResourceKey,
                    ResolveResultTypeName(AssertValueTypeName),
                    Strings.ReadHistoricalResultsAction_GeneratedTestResources_Loaded_result);
            }
        }

        /// <summary>
        /// Saves the action to XML.
        /// </summary>
        /// <returns>
        /// The saved XML element.
        /// </returns>
        public override XElement ToXElement()
        {
            var element = base.ToXElement();
            // The attribute is always written, as an empty string when AssertionName is blank.
            // Loading therefore always finds the attribute, although a blank name comes back as
            // empty rather than null.
            element.Add(string.IsNullOrWhiteSpace(AssertionName) ? string.Empty.ToXAttribute("assertionName") : AssertionName.ToXAttribute("assertionName"));
            return element;
        }

        /// <summary>
        /// Loads the action from XML.
        /// </summary>
        /// <param name="element">The XML element containing the action.</param>
        public override void FromXElement(XElement element)
        {
            // Base state, including the option values behind the properties, is restored first.
            // Only AssertionName lives outside the options and is read separately.
            base.FromXElement(element);

            AssertionName = element.GetChildAttributeValue("assertionName");
        }
    }
}
