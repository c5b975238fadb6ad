namespace GarbeNix.LegiTest.Core.Actions
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Security.Permissions;
    using Assets;
    using AssetGatherers;
    using Categories;
    using Contracts.Core;
    using Contracts.Generation;
    using Elements;
    using Helper;
    using Options;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Rest;
    using GarbeNix.Common.Sql.RowStoreGrid;
    using GarbeNix.Common.Wrappers;
    using Properties;

    /// <summary>
    /// Rest Execute query action, loads grids for input into source actions in the test suite as test resources.
    /// </summary>
    public class RestExecuteQueryGridAction : TestStepAction, IGridColumnProvider
    {
        /// <summary>
        /// The display name of the action.
        /// </summary>
        internal const string ActionDisplayName = "Execute REST Query (Grid)";

        /// <summary>
        /// The unique action type identifier.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("15864AB4-CF98-42CF-86C2-2F62EFD0FF00");

        /// <summary>
        /// Initializes a new instance of the <see cref="RestExecuteQueryGridAction" /> class.
        /// </summary>
        public RestExecuteQueryGridAction()
            : base(UniqueActionTypeId, CreateOptions())
        {
            this.Name = ActionDisplayName;
            this.TestCategory = CloudTestCategory.Instance;
            this.IconGeometry = "M77.854997,106.914 L77.854997,117.956 109.039,121.81499 109.039,108.59999 z M109.039,91.124996 " +
                "L77.854997,91.356997 77.854997,101.277 109.039,102.484 z M109.039,71.561996 L77.854997,74.446997 77.854997,85.681997" +
                " 109.039,84.962996 z M114.513,65.561996 L114.513,128 72.379997,122.77299 72.379997,69.450996 z M14.097996,47.067997 " +
                "C17.619999,52.125997 21.640999,58.061996 26.824997,66.190996 L58.812998,116.352 64.129997,112.96099 64.129997,121.921" +
                " 54.593998,128 17.196999,69.342996 7.3190002,53.847996 z M59.919998,0 L78.955997,29.870995 97.435997,58.852997 " +
                "64.129997,61.927996 64.129997,73.414997 57.872997,63.602997 C56.699997,61.766996 55.682997,59.833996 55.014997,58.110996" +
                " 51.961998,49.945996 54.844997,41.652996 63.411997,36.191996 66.010997,34.533997 68.193997,33.571997 70.073997,32.803997 " +
                "L56.123997,10.935997 C54.247997,11.700996 53.176998,12.384998 51.034998,13.749996 43.847998,18.332996 37.596996,28.772995 " +
                "40.699997,42.069996 L40.086998,42.459997 31.143997,30.018997 36.421997,24.739998 30.460999,18.781998 z M0,0 L24.754997,24.741997 " +
                "0,49.499996 z";
        }

        /// <summary>
        /// Gets the parameters which are actually parameterizable.
        /// </summary>
        /// <value>
        /// The parameterizable property names.
        /// </value>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // These names must match the property names, because the generator builds
                // parameter expressions from them through GetParameterExpression.
                yield return "EndpointUrl";
                yield return "PostData";
                yield return "ContentType";
                yield return "FilterExpression";
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance has an implicit connection.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance has an implicit connection; otherwise, <c>false</c>.
        /// </value>
        public bool HasImplicitConnection { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance has an implicit resource key.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance has an implicit resource key; otherwise, <c>false</c>.
        /// </value>
        public bool HasImplicitResourceKey { get; set; }

        /// <summary>
        /// Gets or sets the connection asset unique id.
        /// </summary>
        /// <value>
        /// The connection asset unique id.
        /// </value>
        public Guid ConnectionAssetUniqueId
        {
            get { return this.CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"]; }
            set { this.CreationParameters.ComposedOptions<Guid>()["ConnectionAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Gets or sets the target resource key.
        /// </summary>
        /// <value>
        /// The target resource key.
        /// </value>
        public string TargetResourceKey
        {
            get { return this.CreationParameters.StringOptions["TargetResourceKey"]; }
            set { this.CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <summary>
        /// Gets or sets the endpoint URL.
        /// </summary>
        /// <value>
        /// The endpoint URL.
        /// </value>
        [SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings")]
        public string EndpointUrl
        {
            get { return this.CreationParameters.StringOptions["EndpointUrl"]; }
            set { this.CreationParameters.StringOptions["EndpointUrl"] = value; }
        }

        /// <summary>
        /// Gets or sets the type of the content.
        /// </summary>
        /// <value>
        /// The type of the content.
        /// </value>
        public string ContentType
        {
            get { return this.CreationParameters.StringOptions["ContentType"]; }
            set { this.CreationParameters.StringOptions["ContentType"] = value; }
        }

        /// <summary>
        /// Gets or sets the post data.
        /// </summary>
        /// <value>
        /// The post data.
        /// </value>
        public string PostData
        {
            get { return this.CreationParameters.StringOptions["PostData"]; }
            set { this.CreationParameters.StringOptions["PostData"] = value; }
        }

        /// <summary>
        /// Gets or sets the root path.
        /// </summary>
        /// <value>
        /// The root path.
        /// </value>
        public string RootPath
        {
            get { return this.CreationParameters.StringOptions["RootPath"]; }
            set { this.CreationParameters.StringOptions["RootPath"] = value; }
        }

        /// <summary>
        /// Gets or sets the cursor finished value.
        /// </summary>
        /// <value>
        /// The cursor finished value.
        /// </value>
        public string CursorFinishedValue
        {
            get { return this.CreationParameters.StringOptions["CursorFinishedValue"]; }
            set { this.CreationParameters.StringOptions["CursorFinishedValue"] = value; }
        }

        /// <summary>
        /// Gets or sets the cursor value token path.
        /// </summary>
        /// <value>
        /// The cursor value token path.
        /// </value>
        public string CursorValueTokenPath
        {
            get { return this.CreationParameters.StringOptions["CursorValueTokenPath"]; }
            set { this.CreationParameters.StringOptions["CursorValueTokenPath"] = value; }
        }

        /// <summary>
        /// Gets or sets the cursor query string parameter.
        /// </summary>
        /// <value>
        /// The cursor query string parameter.
        /// </value>
        public string CursorQueryStringParameter
        {
            get { return this.CreationParameters.StringOptions["CursorQueryStringParameter"]; }
            set { this.CreationParameters.StringOptions["CursorQueryStringParameter"] = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the cursor value is url].
        /// </summary>
        /// <value>
        /// <c>true</c> if is cursor value url; otherwise, <c>false</c>.
        /// </value>
        public bool IsCursorValueUrl
        {
            get { return this.CreationParameters.BoolOptions["IsCursorValueUrl"]; }
            set { this.CreationParameters.BoolOptions["IsCursorValueUrl"] = value; }
        }

        /// <summary>
        /// Gets or sets the timeout seconds.
        /// </summary>
        /// <value>
        /// The timeout seconds.
        /// </value>
        public int TimeoutSeconds
        {
            get { return this.CreationParameters.Int32Options["TimeoutSeconds"]; }
            set { this.CreationParameters.Int32Options["TimeoutSeconds"] = value; }
        }

        /// <summary>
        /// Gets or sets the HTTP request method.
        /// </summary>
        /// <value>
        /// The HTTP request method.
        /// </value>
        public WebRequestMethod HttpRequestMethod
        {
            get { return this.CreationParameters.EnumOptions<WebRequestMethod>()["HttpRequestMethod"]; }
            set { this.CreationParameters.EnumOptions<WebRequestMethod>()["HttpRequestMethod"] = value; }
        }

        /// <summary>
        /// Gets or sets the result return format.
        /// </summary>
        /// <value>
        /// The result return format.
        /// </value>
        public ApiReturnFormat ResultsReturnFormat
        {
            get { return this.CreationParameters.EnumOptions<ApiReturnFormat>()["ResultsReturnFormat"]; }
            set { this.CreationParameters.EnumOptions<ApiReturnFormat>()["ResultsReturnFormat"] = value; }
        }

        /// <summary>
        /// Gets or sets the filter expression.
        /// </summary>
        /// <value>
        /// The filter expression.
        /// </value>
        public string FilterExpression
        {
            get
            {
                return this.CreationParameters.StringOptions["FilterExpression"];
            }

            set
            {
                this.CreationParameters.StringOptions["FilterExpression"] = value;
                // Only FilterExpression raises a change notification when set. The other
                // properties write to the option store without notifying.
                this.RaisePropertyChanged("FilterExpression");
            }
        }

        /// <summary>
        /// Gets or sets the grid columns.
        /// </summary>
        /// <value>
        /// The grid columns.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public List<RestColumn> GridColumns
        {
            // The property name differs from the storage key "ColumnsForGrid", which is the key
            // used in CreateOptions.
            get { return this.CreationParameters.ListOptions<RestColumn>()["ColumnsForGrid"]; }
            set { this.CreationParameters.ListOptions<RestColumn>()["ColumnsForGrid"] = value; }
        }

        /// <summary>
        /// Gets or sets the headers.
        /// </summary>
        /// <value>
        /// The headers.
        /// </value>
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public List<RestRequestHeader> Headers
        {
            get { return this.CreationParameters.ListOptions<RestRequestHeader>()["Headers"]; }
            set { this.CreationParameters.ListOptions<RestRequestHeader>()["Headers"] = value; }
        }

        /// <summary>
        /// Creates the user edit control for the element.
        /// </summary>
        /// <returns>
        /// A user edit control used to edit properties specific to this type of asset.
        /// </returns>
        public override ElementEditor CreateUserEditorControl()
        {
            return new RestExecuteQueryGridActionEditor(this);
        }

        /// <summary>
        /// Creates the options of the action.
        /// </summary>
        /// <returns>The option group.</returns>
        private static IOptionGroup CreateOptions()
        {
            // The option keys registered here are the same strings the properties read and write
            // through CreationParameters. Renaming a key on one side only breaks the lookup.
            var group = new OptionGroup("ExecuteRestQueryAction", ActionDisplayName, "Configure the parameters to load a grid from a rest endpoint into the test resources");
            group.Add(new TestAssetPickerOption("ConnectionAssetUniqueId", "Connection asset", "The connection against which to run the query", new[] { CoreAssetGroups.Connections }));
            group.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the grid placed in the test resources", false));
            group.Add(new StringOption("EndpointUrl", "Endpoint Url", "The endpoint to call.", string.Empty));
            group.Add(new EnumOption<WebRequestMethod>("HttpRequestMethod", "Http Request Method", "The request method to use when calling the endpoint url", WebRequestMethod.Get));
            group.Add(new StringOption("PostData", "Post Data", "If using the Post Http request method, this will be the data added to the post call", string.Empty));
            group.Add(new EnumOption<ApiReturnFormat>("ResultsReturnFormat", "Results Returned In", "The format of the data being returned from the endpoint", ApiReturnFormat.Json));
            group.Add(new StringOption("RootPath", "Root Results Path (Json Token or XPath Query)", "The root path of the results being returned from the endpoint where you want to start gathering data", string.Empty));
            group.Add(new StringOption("ContentType", "Request Content Type", "The request content type. Default is applicationjson", string.Empty));
            group.Add(new StringOption("CursorValueTokenPath", "Cursor Value Token Path", "The token path of where to get the cursor value", string.Empty));
            group.Add(new BoolOption("IsCursorValueUrl", "Is Cursor Value A Url?", "Check this option if the value of the cursor is a url", false));
            group.Add(new Int32Option("TimeoutSeconds", "Execution Timeout In Seconds", "The number of seconds before a timeout occurs calling the endpoint. 0 = No timeout.", 0));
            group.Add(new StringOption("CursorQueryStringParameter", "Cursor Query String Parameter", "The query string parameter that will be appended to the Endpoint Url when a cursor value is detected", string.Empty));
            group.Add(new StringOption("CursorFinishedValue", "Cursor Finished Value", "The value that determines the cursor is done. Leave empty by default.", string.Empty));
            // Columns and headers are persisted through their ToXElement and FromXElement pairs.
            // Both halves must stay in step for saved suites to reload.
            group.Add(new ListOption<RestColumn>("ColumnsForGrid", "Columns Grid", "The columns to be loaded into the grid", new List<RestColumn>(), column => column.ToXElement(), RestColumn.FromXElement));
            group.Add(new ListOption<RestRequestHeader>("Headers", "Headers", "Headers to add to the rest api call", new List<RestRequestHeader>(), header => header.ToXElement(), RestRequestHeader.FromXElement));
            group.Add(new StringOption("FilterExpression", Strings.GridFilterAction_CreateOptions_Filter_text, Strings.GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid, string.Empty));
            return group;
        }

        /// <summary>
        /// Validates the parameters.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns>
        /// Validation results.
        /// </returns>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // All checks run and every failure is collected, so one validation pass can report
            // several errors together.
            return ValidationResultFactory.Create(errors =>
                {
                    // An empty Guid is the option's unset value, so the missing-selection case is
                    // reported separately from a selection that no longer resolves to an asset.
                    if (this.ConnectionAssetUniqueId == Guid.Empty)
                    {
                        errors.Add("No connection asset selected");
                    }
                    else if (this.GetAsset(this.ConnectionAssetUniqueId) == null)
                    {
                        errors.Add("Connection asset selected could not be found");
                    }

                    // Whitespace-only keys and URLs are treated the same as empty ones.
                    if (string.IsNullOrWhiteSpace(this.TargetResourceKey))
                    {
                        errors.Add("No target resource key selected");
                    }

                    if (string.IsNullOrWhiteSpace(this.EndpointUrl))
                    {
                        errors.Add("You need to enter an Endpoint Url.");
                    }
                });
        }

        /// <summary>
        /// Create code statements required for the element to call its actual logic.
        /// </summary>
        /// <param name="container">The container holding all information about the test suite.</param>
        /// <param name="context">Context for the generation process.</param>
        /// <returns>
        /// A list of statements.
        /// </returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The asset is looked up in the container being generated rather than through
            // this.GetAsset, so an asset that passed validation but is absent from this suite
            // still stops generation.
            ITestAsset connectionAsset = container.GetAsset(this.ConnectionAssetUniqueId);
            if (connectionAsset == null)
            {
            throw new InvalidOperationException("Cannot create store grid from query action for connection asset not contained in the test suite  - '{0}'.".FormatInvariant(this.ConnectionAssetUniqueId));
            }

            // The connection asset's statements declare the "connection" local, which the
            // statements emitted below refer to by name. They must therefore come first.
            foreach (var statement in connectionAsset.ReadToVariable("connection"))
            {
                yield return statement;
            }

            foreach (var statement in this.CreateConnectionStatements())
            {
                yield return statement;
            }

            // "grid" is the local declared by CreateConnectionStatements. Renaming it in either
            // place breaks the generated code.
            var resourceStore = new CodeVariableReferenceExpression("grid");
            // The grid is stored under TargetResourceKey. This must match the key declared in
            // GeneratedTestResources so that later steps can resolve it.
            yield return context.TestResources.Store(this.TargetResourceKey, resourceStore);
        }

        /// <summary>
        /// Creates the statements that configure the connection and load the grid.
        /// </summary>
        /// <returns>Code statements.</returns>
        internal IEnumerable<CodeStatement> CreateConnectionStatements()
        {
            // The timeout is written into the generated code as a literal taken when the code is
            // generated, not read at run time. A value of 0 means no timeout, matching the
            // option's default.
            yield return new CodeAssignStatement(
                new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("connection"), "TimeoutSeconds"),
                new CodePrimitiveExpression(this.TimeoutSeconds));

            // The grid is loaded by a static call to RestGridHelper.LoadGrid in the generated
            // code. Its argument order below must match that method's parameter list.
            var loadMethod = new CodeMethodReferenceExpression(new CodeTypeReferenceExpression(typeof(RestGridHelper)), "LoadGrid");

            // Both lists are declared before any header or column statements are emitted, because
            // those statements add to the "gridColumns" and "headers" locals by name.
            yield return new CodeVariableDeclarationStatement(typeof(List<RestColumn>), "gridColumns", new CodeObjectCreateExpression(typeof(List<RestColumn>)));

            yield return new CodeVariableDeclarationStatement(typeof(List<RestRequestHeader>), "headers", new CodeObjectCreateExpression(typeof(List<RestRequestHeader>)));

            foreach (var statement in this.CreateCodeHeadersStatements())
            {
                yield return statement;
            }

            foreach (var statement in this.CreateCodeResultsColumnStatements())
            {
                yield return statement;
            }

            // Only EndpointUrl, PostData, ContentType and FilterExpression go through
            // GetParameterExpression, matching ParameterizablePropertyNames. The remaining
            // settings are baked in as literals when the code is generated.
            var load = new CodeVariableDeclarationStatement(
                typeof(Grid),
                "grid",
                new CodeMethodInvokeExpression(
                    loadMethod,
                    new CodeVariableReferenceExpression("connection"),
                    this.GetParameterExpression(() => this.EndpointUrl),
                    this.GetParameterExpression(() => this.PostData),
                    this.GetParameterExpression(() => this.ContentType),
                    new CodeVariableReferenceExpression("gridColumns"),
                    new CodeCastExpression(typeof(WebRequestMethod), new CodePrimitiveExpression(Convert.ToInt32(this.HttpRequestMethod))),
                    new CodeCastExpression(typeof(ApiReturnFormat), new CodePrimitiveExpression(Convert.ToInt32(this.ResultsReturnFormat))),
                    new CodePrimitiveExpression(this.RootPath ?? string.Empty),
                    new CodePrimitiveExpression(this.CursorValueTokenPath),
                    new CodePrimitiveExpression(this.CursorQueryStringParameter),
                    new CodePrimitiveExpression(this.CursorFinishedValue),
                    new CodePrimitiveExpression(this.IsCursorValueUrl),
                    new CodeVariableReferenceExpression("headers"),
                    this.GetParameterExpression(() => this.FilterExpression)));

            yield return load;
        }

        /// <summary>
        /// Creates the code results column statements.
        /// </summary>
        /// <returns>Code statements.</returns>
        private IEnumerable<CodeStatement> CreateCodeResultsColumnStatements()
        {
            // Columns get the generated names restColumn0, restColumn1, ... in list order, so
            // three columns produce restColumn0 to restColumn2. The counter restarts at zero on
            // every call, so these statements must be emitted only once per generated method or
            // the names would clash.
            int i = 0;
            foreach (var col in this.GridColumns)
            {
                var columnName = "restColumn{0}".FormatInvariant(i);
                ++i;

                yield return new CodeVariableDeclarationStatement(
                    typeof(RestColumn),
                    columnName,
                    new CodeObjectCreateExpression(typeof(RestColumn)));

                yield return new CodeAssignStatement(
                        new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(columnName), "Name"),
                        new CodePrimitiveExpression(col.Name));

                CodeTypeReference dataType = new CodeTypeReference(col.DataType);

                yield return new CodeAssignStatement(
                    new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(columnName), "DataType"),
                    new CodeTypeOfExpression(dataType));

                yield return new CodeAssignStatement(
                    new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(columnName), "TokenPath"),
                    new CodePrimitiveExpression(col.TokenPath));

                yield return new CodeExpressionStatement(
                    new CodeMethodInvokeExpression(
                        new CodeMethodReferenceExpression(
                            new CodeVariableReferenceExpression("gridColumns"),
                            "Add"),
                            new CodeVariableReferenceExpression(columnName)));
            }
        }

        /// <summary>
        /// Creates the code headers statements.
        /// </summary>
        /// <returns>Code statements.</returns>
        private IEnumerable<CodeStatement> CreateCodeHeadersStatements()
        {
            // Headers get the generated names header0, header1, ... in list order. The prefix
            // differs from the column prefix, so header and column locals never collide even
            // though both counters start at zero.
            int i = 0;
            foreach (var header in this.Headers)
            {
                string headerName = "header{0}".FormatInvariant(i);
                ++i;

                yield return new CodeVariableDeclarationStatement(
                    typeof(RestRequestHeader),
                    headerName,
                    new CodeObjectCreateExpression(typeof(RestRequestHeader)));

                yield return new CodeAssignStatement(
                        new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(headerName), "Name"),
                        new CodePrimitiveExpression(header.Name));

                var headerValue = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(headerName), "Value");
                // The header value goes through the parameter provider's expanded string literal,
                // so parameter references inside a header value are resolved in the generated
                // code. The header name is emitted as a plain literal and is never expanded.
                yield return new CodeAssignStatement(headerValue, ParameterProvider.GetExpandedStringLiteralExpression(header.Value));

                yield return
                    new CodeExpressionStatement(
                        new CodeMethodInvokeExpression(
                            new CodeMethodReferenceExpression(new CodeVariableReferenceExpression("headers"), "Add"),
                            new CodeVariableReferenceExpression(headerName)));
            }
        }

        /// <summary>
        /// Gets the unique asset ids used by the action / element.
        /// </summary>
        /// <returns>
        /// A list of unique ids for assets.
        /// </returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // The id is yielded even when it is Guid.Empty, that is, when no connection asset has
            // been selected.
            yield return this.ConnectionAssetUniqueId;
        }

        /// <summary>
        /// Gets the test resources generated by the test step.
        /// </summary>
        /// <value>
        /// The generated test resources.
        /// </value>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // The resource is declared as IGrid, while the generated code stores a variable of
                // type Grid.
                yield return new TestResource(this, this.TargetResourceKey, typeof(IGrid).FullName, "Grid");
            }
        }

        /// <summary>
        /// Gets a collection of grid columns that can be used in the query bar UIs.
        /// </summary>
        /// <value>
        /// The grid columns collection..
        /// </value>
        public IList<GridColumn> GetColumns(ITestSuite suite)
        {
            // The index is captured by the lambda and incremented as each column is projected, so
            // the ordinals come out as 0, 1, 2, ... in GridColumns order. ToList forces the
            // projection at once, so the ordinals are fixed when this method returns. The suite
            // argument is not read.
            int i = 0;
            // A column whose DataType is null throws here, because ToString is called on it.
            return this.GridColumns.Select(col => new GridColumn(i++, col.Name, col.DataType.ToString())).ToList();
        }
    }
}
