/*
 * Builds a test step that calls a REST endpoint through a connection asset and keeps one value
 * from the response as a named test resource. Its settings live in an option group; each property
 * reads and writes the action's creation parameters under the same key string that the group
 * registers. Validation checks that the connection asset, resource key, endpoint and value path
 * are set. At code generation the action emits CodeDom statements in a fixed order: load the
 * connection into a variable, set its timeout, build a header list, call
 * RestGridLoader.ExecuteScalar, assert the result's type, then store the result. GetTypeOf feeds
 * both the generated type assertion and the declared resource type, so the two always agree.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.Common.Attributes;
using GarbeNix.Common.Rest;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Executes a rest api call, expecting a single scalar result
    /// </summary>
    public class RestExecuteQueryScalarAction : TestStepAction
    {
        /// <summary>
        /// The test step type unique id
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("3CDFB0AB-BA51-442B-BD8E-439D4FAC4E0F");

        /// <summary>
        /// Used both as the step's display Name and as the title of its option group.
        /// </summary>
        internal const string ActionName = "Execute REST Query (Scalar)";

        /// <summary>
        /// Constructs a new RestExecuteQueryScalarAction
        /// </summary>
        public RestExecuteQueryScalarAction()
            : base(UniqueActionTypeId, CreateOptionGroup())
        {
            Name = ActionName;
            TestCategory = CloudTestCategory.Instance;
            IconGeometry = ""
                           + "M77.848999,106.902 L77.848999,117.939 109.038,121.813 109.038,108.589 z M72.380997,101.118 L114.514,102.77"
                           + "3 114.514,128 72.380997,122.78 z M14.653999,46.513 C18.268,51.692001 22.393,57.762001 27.768,66.191002 L5"
                           + "9.756001,116.352 64.130997,113.562 64.130997,122.522 55.536999,128 18.139999,69.343002 7.8950005,53.271999 z"
                           + " M60.863998,0 L79.900002,29.870001 117.346,88.596001 108.434,94.278 77.606003,93.067001 58.816002,63.603001"
                           + " C57.644001,61.765999 56.625999,59.833 55.958,58.110001 52.905998,49.945999 55.787998,41.653 64.356003,36."
                           + "191002 66.954002,34.533001 69.138,33.571999 71.017998,32.803001 L57.068001,10.935001 C55.192001,11.7 54.119"
                           + "999,12.385 51.978001,13.749001 44.792,18.332001 38.540001,28.771999 41.644001,42.07 L41.029999,42.459 31.694"
                           + ",29.469999 36.424,24.739 30.83,19.148001 z M0,0 L24.754999,24.742001 0,49.5 z"
                           + "";
        }

        /// <summary>
        /// Create an editor control for editing an instance of RestExecuteQueryScalarAction
        /// </summary>
        /// <returns>An editor control for editing</returns>
        public override ElementEditor CreateUserEditorControl()
        {
            // The editor is handed this instance, so its edits go to the same creation parameters
            // that the properties below read.
            return new RestExecuteQueryScalarActionEditor(this);
        }

        /// <summary>
        /// Every key string registered here is the one a property below uses to index
        /// CreationParameters, so renaming a key means changing it in both places. A new action
        /// starts with empty strings, Get, Json, a timeout of 0, String as the expected type and an
        /// empty header list.
        /// </summary>
        private static IOptionGroup CreateOptionGroup()
        {
            var optionGroup = new OptionGroup("ExecuteRestQueryScalarAction", ActionName, "Configure the parameters to load a value from an rest endpoint into the test resources");

            optionGroup.Add(new TestAssetPickerOption("ConnectionAssetUniqueId", "Connection asset", "The connection against which to run the query", CoreAssetGroups.Connections));
            optionGroup.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the value placed in the test resources", false));
            optionGroup.Add(new StringOption("EndpointUrl", "Endpoint Url", "The endpoint to call.", string.Empty));
            optionGroup.Add(new EnumOption<WebRequestMethod>("HttpRequestMethod", "Http Request Method", "The request method to use when calling the endpoint url", WebRequestMethod.Get));
            optionGroup.Add(new StringOption("PostData", "Post Data", "If using the Post Http request method, this will be the data added to the post call", string.Empty));
            optionGroup.Add(new EnumOption<ApiReturnFormat>("ResultsReturnFormat", "Results Returned In", "The format of the data being returned from the endpoint", ApiReturnFormat.Json));
            optionGroup.Add(new StringOption("PathToValue", "Value Path (Json Token or XPath Query)", "The path of the json token or xpath query that points to the value being set to the resource", string.Empty));
            optionGroup.Add(new StringOption("ContentType", "Request Content Type", "The request content type. Default is applicationjson", string.Empty));
            // The value is copied as a literal into the generated code's connection.TimeoutSeconds
            // assignment; the option text describes 0 as no timeout.
            optionGroup.Add(new Int32Option("TimeoutSeconds", "Execution Timeout In Seconds", "The number of seconds before a timeout occurs calling the endpoint. 0 = No timeout.", 0));
            optionGroup.Add(new EnumOption<ExpectedType>("ExpectedType", "Expected type", "The type expected from the scalar query", GarbeNix.LegiTest.Core.Enums.ExpectedType.String));
            // The two lambdas convert each header to and from an XElement, which is how the header
            // list is serialized in the option store.
            optionGroup.Add(new ListOption<RestRequestHeader>("Headers", "Headers", "Headers to add to the rest api call", new List<RestRequestHeader>(), p => p.ToXElement(), RestRequestHeader.FromXElement));

            return optionGroup;
        }

        /// <summary>
        /// Get the parameterizable property names
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            // These three properties go through GetParameterExpression in CreateStatements.
            // PathToValue is emitted as a plain literal instead, and header values are expanded
            // separately in CreateHeaderStatements.
            get
            {
                yield return "EndpointUrl";
                yield return "PostData";
                yield return "ContentType";
            }
        }

        /// <summary>
        /// validates the parameters of the action (if any)
        /// </summary>
        /// <param name="parameterProvider">A parameter provider, used to provide parameter values from a variety of sources</param>
        /// <returns>A <see cref="GarbeNix.Common.Wrappers.IValidationResult"/> indicating whether the parameters are valid or not.</returns>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // Every check runs and adds its own message rather than stopping at the first failure.
            // For example, an action with no asset and a blank value path reports two errors.
            return ValidationResultFactory.Create(errors =>
            {
                // Guid.Empty stands for no selection, so the asset lookup is only attempted when
                // an id is actually set.
                if (ConnectionAssetUniqueId == Guid.Empty)
                {
                    errors.Add("No connection asset selected");
                }
                else
                {
                    // A set id that no longer resolves to an asset gets its own message, separate
                    // from the no-selection case.
                    if (this.GetAsset(ConnectionAssetUniqueId) == null)
                    {
                        errors.Add("Connection asset selected could not be found");
                    }
                }

                // IsNullOrWhiteSpace treats a key of only spaces as missing, the same as null or
                // empty.
                if (String.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No target resource key selected");
                }

                if (String.IsNullOrWhiteSpace(EndpointUrl))
                {
                    errors.Add("No Endpoint Url is defined.");
                }

                // The value path is required whether the return format is Json or Xml, because
                // ExecuteScalar always receives it.
                if (String.IsNullOrWhiteSpace(PathToValue))
                {
                    errors.Add("No Path To Value is defined.");
                }
            });
        }

        /// <summary>
        /// The unique identifier of the connection asset we'll use to read the store from
        /// </summary>
        public Guid ConnectionAssetUniqueId
        {
            // The Guid is kept in the composed-options store, keyed like the other properties by
            // its option name.
            get { return CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
        }

        /// <summary>
        /// The key of the generated test resource
        /// </summary>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }
        /// <summary>
        /// The endpoint url to call.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings")]
        public string EndpointUrl
        {
            get { return CreationParameters.StringOptions["EndpointUrl"]; }
            set { CreationParameters.StringOptions["EndpointUrl"] = value; }
        }
        /// <summary>
        /// The content type to use on the request from the endpoint. Default is application/json
        /// </summary>
        public string ContentType
        {
            get { return CreationParameters.StringOptions["ContentType"]; }
            set { CreationParameters.StringOptions["ContentType"] = value; }
        }

        /// <summary>
        /// The data to use when doing a post to an endpoint. If not using the post method, this is not neccesary
        /// </summary>
        public string PostData
        {
            get { return CreationParameters.StringOptions["PostData"]; }
            set { CreationParameters.StringOptions["PostData"] = value; }
        }

        /// <summary>
        /// The path to value.
        /// </summary>
        public string PathToValue
        {
            get { return CreationParameters.StringOptions["PathToValue"]; }
            set { CreationParameters.StringOptions["PathToValue"] = value; }
        }

        /// <summary>
        /// The number of seconds to allow the execution to go on.
        /// </summary>
        public int TimeoutSeconds
        {
            // Stored as an Int32 option with no range check here; negative values reach the
            // generated code unchanged.
            get { return CreationParameters.Int32Options["TimeoutSeconds"]; }
            set { CreationParameters.Int32Options["TimeoutSeconds"] = value; }
        }

        /// <summary>
        /// The request method
        /// </summary>
        public WebRequestMethod HttpRequestMethod
        {
            get { return CreationParameters.EnumOptions<WebRequestMethod>()["HttpRequestMethod"]; }
            set { CreationParameters.EnumOptions<WebRequestMethod>()["HttpRequestMethod"] = value; }
        }

        /// <summary>
        /// The return format of the data gathered from the endpoint.
        /// </summary>
        public ApiReturnFormat ResultsReturnFormat
        {
            get { return CreationParameters.EnumOptions<ApiReturnFormat>()["ResultsReturnFormat"]; }
            set { CreationParameters.EnumOptions<ApiReturnFormat>()["ResultsReturnFormat"] = value; }
        }

        /// <summary>
        /// The expected type of the result.
        /// </summary>
        public ExpectedType ExpectedType
        {
            get { return CreationParameters.EnumOptions<ExpectedType>()["ExpectedType"]; }
            set { CreationParameters.EnumOptions<ExpectedType>()["ExpectedType"] = value; }
        }

        /// <summary>
        /// The headers to add to the rest api call.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public List<RestRequestHeader> Headers
        {
            // The getter returns the stored list itself, and the setter replaces it under the
            // "Headers" key. CreateHeaderStatements walks this list in order.
            get { return CreationParameters.ListOptions<RestRequestHeader>()["Headers"]; }
            set { CreationParameters.ListOptions<RestRequestHeader>()["Headers"] = value; }
        }

        #region Code Generation
        /// <summary>
        /// Create the statements
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="context">The context in which we are generating these code statements.</param>
        /// <returns>
        /// An enumeration of statements
        /// </returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The asset is resolved from the container passed in, not from this step, and
            // generation stops with an exception if it is absent.
            var asset = container.GetAsset(ConnectionAssetUniqueId);

            if (asset == null)
                throw new InvalidOperationException(String.Format(CultureInfo.InvariantCulture, "Cannot create store grid from query action for connection asset not contained in the test suite  - '{0}'.", ConnectionAssetUniqueId));

            // The asset emits statements that declare a variable named "connection". Every later
            // statement refers to that exact name, so the two must stay in step.
            foreach (var statement in asset.ReadToVariable("connection"))
                yield return statement;
            // Sets the generated connection's TimeoutSeconds to the configured literal before the
            // REST call is made.
            yield return
                new CodeAssignStatement(
                    new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"),
                                                        "TimeoutSeconds"),
                    new CodePrimitiveExpression(TimeoutSeconds));

            // The list must be declared before the header statements, because each of those calls
            // headers.Add.
            yield return new CodeVariableDeclarationStatement(typeof(List<RestRequestHeader>), "headers", new CodeObjectCreateExpression(typeof(List<RestRequestHeader>)));

            foreach (var statement in CreateHeaderStatements())
                yield return statement;

            // Emits the ExecuteScalar call with arguments in this order: connection, endpoint,
            // post data, content type, method, format, value path, headers. The enum values are
            // written as their integer value cast back to the enum type; an enum whose underlying
            // value is 1 becomes a cast of the literal 1. The result is typed as object and held
            // in "scalarResult".
            yield return
                new CodeVariableDeclarationStatement(typeof(object),
                    "scalarResult",
                    new CodeMethodInvokeExpression(
                        new CodeMethodReferenceExpression(
                            new CodeTypeReferenceExpression(
                                typeof(RestGridLoader)),
                                "ExecuteScalar"),
                                new CodeVariableReferenceExpression("connection"),
                                GetParameterExpression<String>(() => EndpointUrl),
                                GetParameterExpression<String>(() => PostData),
                                GetParameterExpression<String>(() => ContentType),
                                new CodeCastExpression(typeof(WebRequestMethod), new CodePrimitiveExpression(Convert.ToInt32(HttpRequestMethod))),
                                new CodeCastExpression(typeof(ApiReturnFormat), new CodePrimitiveExpression(Convert.ToInt32(ResultsReturnFormat))),
                                new CodePrimitiveExpression(PathToValue),
                                new CodeVariableReferenceExpression("headers"))
                                );

            // The assertion code comes from the generation target's emitter and checks
            // scalarResult against the CLR type chosen by GetTypeOf. The failure message is
            // formatted with the current culture and names the ExpectedType value.
            foreach (var statement in container.GenerationTarget.AssertEmitter.IsOfType(UniqueId, Name,
                Strings.RestExecuteQueryScalarAction_CreateStatements_Expected_Type,
                GetTypeOf(ExpectedType),
                new CodeVariableReferenceExpression("scalarResult"), String.Format(CultureInfo.CurrentCulture, Strings.RestExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_type___0__, ExpectedType)))
                yield return statement;

            // Storing the value is the last statement, so it follows the emitted type assertion
            // under TargetResourceKey.
            yield return
                context.TestResources.Store(TargetResourceKey, new CodeVariableReferenceExpression("scalarResult"));
        }

        /// <summary>
        /// Each header becomes four statements: declare a variable, set Name, set Value, add it to
        /// "headers". Variables are numbered header0, header1 and so on so their names don't clash.
        /// Two headers give eight statements, and an empty list gives none.
        /// </summary>
        private IEnumerable<CodeStatement> CreateHeaderStatements()
        {
            // One method reference to headers.Add is built once and shared by every Add call
            // emitted in the loop.
            var methodref = new CodeMethodReferenceExpression(new CodeVariableReferenceExpression("headers"), "Add");
            int headerNum = 0;

            foreach (var restHeader in Headers)
            {
                // The invariant culture keeps the generated variable names in plain digits
                // whatever the machine's culture is.
                string headerName = String.Format(CultureInfo.InvariantCulture, "header{0}", headerNum);

                yield return new CodeVariableDeclarationStatement(typeof(RestRequestHeader), headerName, new CodeObjectCreateExpression(typeof(RestRequestHeader)));
                // The header name is emitted as a fixed literal, while the value on the next line
                // goes through the parameter provider's expansion.
                yield return new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(headerName), "Name"), new CodePrimitiveExpression(restHeader.Name));
                yield return new CodeAssignStatement(new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(headerName), "Value"), ParameterProvider.GetExpandedStringLiteralExpression(restHeader.Value));

                yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(methodref, new CodeVariableReferenceExpression(headerName)));

                // The counter only advances after all four statements for the current header have
                // been yielded.
                headerNum++;
            }
        }

        /// <summary>
        /// Maps the ExpectedType choice to a CLR type. The same mapping sets both the runtime type
        /// check and the declared resource type.
        /// </summary>
        private static Type GetTypeOf(ExpectedType expected)
        {
            switch (expected)
            {
                case ExpectedType.Bool:
                    return typeof(bool);
                case ExpectedType.Byte:
                    return typeof(byte);
                case ExpectedType.Char:
                    return typeof(char);
                case ExpectedType.DateTime:
                    return typeof(DateTime);
                case ExpectedType.Decimal:
                    return typeof(decimal);
                case ExpectedType.Double:
                    return typeof(double);
                case ExpectedType.Float:
                    return typeof(float);
                case ExpectedType.Int:
                    return typeof(int);
                case ExpectedType.Long:
                    return typeof(long);
                case ExpectedType.Object:
                    return typeof(object);
                case ExpectedType.SByte:
                    return typeof(sbyte);
                case ExpectedType.Short:
                    return typeof(short);
                case ExpectedType.UInt:
                    return typeof(uint);
                case ExpectedType.ULong:
                    return typeof(ulong);
                case ExpectedType.UShort:
                    return typeof(ushort);
                // String and any value without its own case fall through to string, so an
                // unmatched enum value still yields a usable type.
                case ExpectedType.String:
                default:
                    return typeof(string);
            }
        }

        #endregion //Code Generation

        #region ITestElement implementation

        /// <summary>
        /// Gets the ids of any assets we use
        /// </summary>
        /// <returns>An enumeration of the unique ids of the assets we use</returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Only the connection asset is reported. If none has been selected, the id returned is
            // Guid.Empty.
            yield return ConnectionAssetUniqueId;
        }

        /// <summary>
        /// The test resources used or generated by this test step
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // The resource type is the CLR full name from GetTypeOf; for example,
                // ExpectedType.Int gives "System.Int32", and String or an unlisted value gives
                // "System.String".
                yield return new Elements.TestResource(this, TargetResourceKey, GetTypeOf(ExpectedType).FullName, "Scalar Value");
            }
        }

        #endregion ITestElement implementation
    }
}
