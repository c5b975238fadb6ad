using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace GarbeNix.TaskFactory.Components.Sources.Facebook
{
	/// <summary>
	/// Summary description for Facebook source.
	/// </summary>
	[
		DtsPipelineComponent(
			UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Facebook.FacebookSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
			CurrentVersion = 1,
			DisplayName = "TF Facebook Source",
			LocalizationType = typeof(FacebookSource),
			ComponentType = ComponentType.SourceAdapter,
			IconResource = @"GarbeNix.TaskFactory.Components.Resources.FacebookSource.ico"
		)
	]
	[
		ComVisible(false),
		System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)
	]
	public class FacebookSource : ComponentBase
	{
		#region Consts

		private const string NO_ENDPOINT                  = @"";
		private const string DEFAULT_PAGING_TOKEN         = @"paging";
		private const string DEFAULT_AFTER_PARAMETER_NAME = @"after";

		#endregion

		private ISocialConnection m_SocialConnection;
		private string m_EndPoint = string.Empty;
		private string m_RootTokenPath = string.Empty;
		private IList<SocialEndpointParameterWithValue> m_EndpointParameters;
		private Dictionary<string, string> m_ColumnPaths;
		private Dictionary<string, int> m_ColumnLineageIds;
		private Transforms.UnpackData.Unpackers.IJsonObjectUnpacker m_Unpacker;

		/// <summary>
		/// Initializes a new instance of the <see cref="FacebookSource" /> class.
		/// </summary>
		public FacebookSource()
		{
			
		}

		/// <summary>
		/// AcquireConnections
		/// </summary>
		/// <param name="transaction">The transaction.</param>
		public override void AcquireConnections(object transaction)
		{
            // Cleared first so that a failed acquire does not leave the connection from an earlier
            // call in place.
            this.m_SocialConnection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            // Looking up a runtime connection that is not in the collection throws, so the lookup
            // is wrapped to report the missing connection by name.
            try
            {
                runtimeConnection = this.ComponentMetaData.RuntimeConnectionCollection["SOCIALOAUTHCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "SOCIALOAUTHCONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }

            var connectionManager = runtimeConnection.ConnectionManager;

            if (connectionManager == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // The connection manager must return an ISocialConnection. Any other type throws
                // an InvalidCastException here, which is reported through the catch below.
                this.m_SocialConnection = (ISocialConnection)connectionManager.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
		}

		/// <summary>
		/// Specified a columns DataType properties
		/// </summary>
		/// <param name="iOutputID">The i output ID.</param>
		/// <param name="iOutputColumnID">The i output column ID.</param>
		/// <param name="eDataType">Type of the e data.</param>
		/// <param name="iLength">Length of the i.</param>
		/// <param name="iPrecision">The i precision.</param>
		/// <param name="iScale">The i scale.</param>
		/// <param name="iCodePage">The i code page.</param>
		/// <exception cref="System.Runtime.InteropServices.COMException">
		/// Unable to find Output.
		/// or
		/// Unable to find Output Column.
		/// </exception>
		public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
		{
			IDTSOutput100 output = this.ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
			if (output == null)
			{
				throw new COMException("Unable to find Output.");
			}

			IDTSOutputColumn100 curentOutputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
			if (curentOutputColumn == null)
			{
				throw new COMException("Unable to find Output Column.");
			}

			DataType oldType = curentOutputColumn.DataType;
			int oldLength = curentOutputColumn.Length;
			int oldPrecision = curentOutputColumn.Precision;
			int oldScale = curentOutputColumn.Scale;
			int oldCodePage = curentOutputColumn.CodePage;

			// If the new data type properties are rejected, the error is reported, the old ones
			// are put back, and the exception is thrown again, so the column keeps a consistent
			// type.
			try
			{
				curentOutputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
			}
			catch (COMException ex)
			{
				bool cancel;
				this.ErrorSupport.FireError(ex.ErrorCode, out cancel);
				curentOutputColumn.SetDataTypeProperties(oldType, oldLength, oldPrecision, oldScale, oldCodePage);
				throw;
			}
		}

		/// <summary>
		/// Retrieves output column specific paths to values in the json document
		/// </summary>
		private void RetrieveColumnTokenPaths()
		{
			this.m_ColumnPaths = new Dictionary<string,string>();
			this.m_ColumnLineageIds = new Dictionary<string, int>();

			var output = this.ComponentMetaData.OutputCollection[0];
			// Only columns whose Token Path has a value are mapped. Both dictionaries are keyed by
			// column name, so two columns with the same name would make Add throw.
			foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
			{
				IDTSCustomProperty100 prop = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Token Path");
				if (MetadataHelpers.DoesPropertyHaveValue(prop))
				{
					this.m_ColumnPaths.Add(column.Name, this.ReplaceVariableValue(prop.Value.ToString(), false));
					// This stores the buffer column index, not the lineage ID, so BufferManager
					// must be available. That is why this runs from SetupForExecute and not at
					// design time.
					this.m_ColumnLineageIds.Add(column.Name, this.BufferManager.FindColumnByLineageID(output.Buffer, column.LineageID));
				}
			}
		}

		/// <summary>
		/// Performs processing necessary to allow the PrimeOutput method and ProcessInput methods 
		/// to take place. This includes doing everything short of actually pulling data from a data 
		/// source or passing data through the pipeline.
		/// </summary>
		protected override void SetupForExecute()
		{
			// The end point and parameter values can contain variable references, which are
			// resolved here. The Root Token Path is used as written.
			this.m_EndPoint = this.ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty), false);
			this.m_RootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Root Token Path", string.Empty);
			
			var endPointParameterValues = MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "End Point Parameters", string.Empty);

			if (!string.IsNullOrEmpty(endPointParameterValues))
			{
				// Empty parameter values are skipped, so they stay empty instead of being passed
				// through variable replacement.
				this.m_EndpointParameters = ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(endPointParameterValues);

				foreach (SocialEndpointParameterWithValue parms in this.m_EndpointParameters.Where(p => p.Value != null && !string.IsNullOrEmpty(p.Value.ToString())))
				{
					var value =  parms.Value;
					parms.Value = this.ReplaceVariableValue(value.ToString(), false);
				}
			}
			else
			{
				this.m_EndpointParameters = new List<SocialEndpointParameterWithValue>();
			}

			this.RetrieveColumnTokenPaths();

			// Built after the column paths are read, since the unpacker takes the finished path
			// map.
			this.m_Unpacker = new Transforms.UnpackData.Unpackers.JsonUnpacker(this.m_ColumnPaths, this.m_RootTokenPath);
		}

		/// <summary>
		/// Called after creation of the component or when the version changes so the component can take 
		/// necessary actions to work with newer versions.
		/// </summary>
		/// <param name="version">The version.</param>
		protected override void UpgradeComponent(int version)
		{
			int latestVersion = ((DtsPipelineComponentAttribute)System.Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
			int componentVersion = this.ComponentMetaData.Version;

			// Only the stored version number is raised. No metadata is migrated between versions.
			if (latestVersion == componentVersion)
				return;

			this.ComponentMetaData.Version = latestVersion;
		}

		/// <summary>
		/// Override this method called after InitializeComponent
		/// </summary>
		protected override string InitialName
		{
			get
			{
				return "TF Facebook Source";
			}
		}

		/// <summary>
		/// Override this method called after InitializeComponent
		/// </summary>
		protected override string InitialDescription
		{
			get
			{
				return "Used to retrieve data from Facebook API's";
			}
		}

		/// <summary>
		/// Inserts the output column at.
		/// </summary>
		/// <param name="outputId">The output id.</param>
		/// <param name="outputColumnIndex">Index of the output column.</param>
		/// <param name="name">The name.</param>
		/// <param name="description">The description.</param>
		/// <returns></returns>
		public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
		{
			// The outputId and outputColumnIndex arguments are ignored. The column is always
			// appended to the first output under the fixed name "NewColumn", as a 50-character
			// DT_WSTR.
			IDTSOutputColumn100 output = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
			output.Name = "NewColumn";
			output.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0);

			// add the token path property
			IDTSCustomProperty100 columnPath = output.CustomPropertyCollection.New();
			// RetrieveColumnTokenPaths reads this property by name, so the name has to stay the
			// same in both places.
			columnPath.Name = "Token Path";
			columnPath.Value = string.Empty;
			return output;
		}

		/// <summary>
		/// Provides a place for the derived class to define component behavior after the base class 
		/// performs its ProvideComponentProperties override.
		/// </summary>
		protected override void SetupComponent()
		{
			this.ComponentMetaData.UsesDispositions = true;
			this.ComponentMetaData.Description = "Used to retrieve data from Facebook API's";
			this.ComponentMetaData.ContactInfo = "TF Facebook Source;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

			// Create a runtime connection
			var runtimeConnection = this.ComponentMetaData.RuntimeConnectionCollection.New();
			// AcquireConnections looks up this name, so the two must match.
			runtimeConnection.Name = "SOCIALOAUTHCONNECTION";
			runtimeConnection.Description = "Task Factory Social OAuth Connection";

			// Create endpoint
			MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "End Point", "The end point used to retrieve data from the Facebook API", string.Empty, string.Empty, true);
			MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "Selected End Point", "The end point selected in the UI. This is not used by the facebook source to retrieve data.", string.Empty, string.Empty, true);
			MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "End Point Parameters", "Parameters used to build the query string used to retrieve data from the Facebook API", string.Empty, string.Empty, true);
			MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "Root Token Path", "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);

			// Create the Output
			this.ComponentMetaData.OutputCollection.New();
			this.ComponentMetaData.OutputCollection[0].Name = "Facebook Source Output";

			// Needed because of the dynamic nature of this component.
			this.ComponentMetaData.ValidateExternalMetadata = false;
		}

		/// <summary>
		/// If the component supports more than one output, the PrimeOutput call should be overridden 
		/// in the derived class. The default implementation makes a call for each output that is defined 
		/// on the data flow component.
		/// </summary>
		/// <param name="outputs">Number of outputs.</param>
		/// <param name="outputIDs">Array of output IDs matching the array of buffers.</param>
		/// <param name="buffers">Array of one or more PipelineBuffer for data retrieval and storage.</param>
		public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
		{
			if (outputIDs == null)
			{
				throw new ArgumentNullException("outputIDs");
			}

			if (buffers == null)
			{
				throw new ArgumentNullException("buffers");
			}

			// With no buffer there is nothing to write, so the method returns and SetEndOfRowset
			// is never called.
			if (buffers.Length < 1)
			{
				return;
			}

			PipelineBuffer buffer = buffers[0];
			if (buffer == null)
			{
                return;
			}
            string content = string.Empty;
            string paging = "";

		    // Keeps requesting pages while the response carries a paging.cursors.after value. Each
		    // pass sends every parameter that has a non-empty value, so the "after" cursor set at
		    // the end of one pass is sent with the next request.
		    do
		    {
		        try
		        {
		            // Parameters with a null or empty value are left out of the request, so an
		            // unset optional parameter adds nothing to the query string.
		            content = this.m_SocialConnection.GetStringFromEndPoint(this.m_EndPoint, this.m_EndpointParameters.Where(p => p.Value != null && !string.IsNullOrEmpty(p.Value.ToString())).ToList());
		        }
		        catch (Exception ex)
		        {
		            var cancel = false;
		            // LastUrl is taken from the connection, so the error names the URL that was
		            // actually called, including the current cursor.
		            this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, string.Format("An error occurred processing calling url {0}. Error was {1}", this.m_SocialConnection.LastUrl, ex.Message));
		            this.ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, this.ComponentMetaData.IdentificationString);
		            throw new PipelineComponentHResultException(-1071607563);
		        }
		        object rawData = DeserializeJson(content);

		        List<Dictionary<string, object>> rows = null;

                //reset paging  for next iteration, paging added because some downloads does not contains all data (Eg : Viewers) , paging  used for do multiple download
		        paging = "";
		        if (rawData is JObject)
		        {
		            JObject obj = rawData as JObject;
		            // Only an object response can carry paging. A top-level array is unpacked as
		            // one page, and the loop ends after it.
		            var pagingToken = obj.SelectToken(DEFAULT_PAGING_TOKEN);
		            if (pagingToken != null )
		            {
		                if (pagingToken.SelectToken("cursors")!=null)
		                {
		                    var afterToken = pagingToken.SelectToken("cursors").SelectToken(DEFAULT_AFTER_PARAMETER_NAME);
		                    if (afterToken != null)
		                    {
		                        paging = afterToken.ToString();
		                    }
		                }
		                
		            }
                    rows = this.m_Unpacker.UnpackData(obj);
		        }
                else
                {
                    // Any result that is not a JObject is treated as a JArray. A scalar or null
                    // document gives null here, and what happens then depends on UnpackData.
                    var arrayData = rawData as JArray;
                    rows = this.m_Unpacker.UnpackData(arrayData);
                }

		        this.FireInformation(0, this.ComponentMetaData.Name, string.Format("Retrieved {0} rows from {1}.", rows.Count, this.m_SocialConnection.LastUrl));

                foreach (Dictionary<string, object> row in rows)
                {
                    buffer.AddRow();

                    foreach (KeyValuePair<string, object> pair in row)
                    {
                        try
                        {
                            if (pair.Value == null)
                            {
                                buffer.SetNull(this.m_ColumnLineageIds[pair.Key]);
                            }
                            else
                            {
                                // Each row key must be the name of a column that has a Token Path.
                                // A key that is missing from m_ColumnLineageIds throws, and the
                                // catch below fails the whole component instead of redirecting the
                                // row.
                                buffer[this.m_ColumnLineageIds[pair.Key]] = pair.Value;
                            }
                        }
                        catch (Exception ex)
                        {
                            bool cancel;
                            this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", pair.Key, pair.Value == null ? "Null" : pair.Value.ToString(), ex.Message));
                            this.ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, this.ComponentMetaData.IdentificationString);
                            throw new PipelineComponentHResultException(-1071607563);
                        }
                    }
                }
            
                if (paging != "")
                {
                    // The "after" parameter is added once and then updated on later pages. This
                    // keeps the list from holding two "after" entries with different cursors.
                    if (this.m_EndpointParameters.All(s => s.Name != DEFAULT_AFTER_PARAMETER_NAME))
                    {
                        // This changes m_EndpointParameters for the rest of the run. The list is
                        // rebuilt only in SetupForExecute, so a later PrimeOutput on the same
                        // instance would start from the last cursor.
                        this.m_EndpointParameters.Add(new SocialEndpointParameterWithValue(DEFAULT_AFTER_PARAMETER_NAME,paging));
                    }
                    else
                    {
                        this.m_EndpointParameters.First(s => s.Name == DEFAULT_AFTER_PARAMETER_NAME).Value =  paging;
                    }

                }

            } while (paging != "");

			// Called once, after all pages have been read. Calling it inside the loop would end
			// the rowset after the first page.
			buffer.SetEndOfRowset();
		}

		/// <summary>
		/// Deserializes the json.
		/// </summary>
		/// <param name="data">The data.</param>
		/// <returns></returns>
		private object DeserializeJson(string data)
		{
			// Deserializing without a target type gives JObject or JArray for a JSON object or
			// array, which is what PrimeOutput tests for.
			using (var sr = new System.IO.StringReader(data))
			using (var reader = new JsonTextReader(sr))
			{
				var serializer = new JsonSerializer();

				return serializer.Deserialize(reader);
			}
		}

		/// <summary>
		/// Override to adjust post-processing of an input column prior to runtime behavior
		/// </summary>
		/// <param name="currentInputColumn"></param>
		/// <param name="usageType"></param>
		protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
		{
			// No additional processing is required
		}

		/// <summary>
		/// Override to check the usage type of a column that is being added input.
		/// </summary>
		/// <param name="virtualInputColumn"></param>
		/// <param name="usageType"></param>
		protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
		{
			// No validation required
		}

		/// <summary>
		/// Source components have no input buffers to process.
		/// </summary>
		/// <param name="inputId"></param>
		/// <param name="buffer"></param>
		protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
		{
		}

		/// <summary>
		/// Source components have no inputs to finalize.
		/// </summary>
		/// <param name="inputId"></param>
		protected override void FinalizeInput(int inputId)
		{
		}

		/// <summary>
		/// Validates the component.
		/// </summary>
		public override DTSValidationStatus Validate()
		{
		    // The license is checked before any metadata validation, so an unlicensed component
		    // fails before the rest of the checks run.
		    Licensing.CheckLicense("IsFacebookSourceEnabled");
		    DTSValidationStatus status = base.Validate();

			if (status == DTSValidationStatus.VS_ISCORRUPT)
				return status;

			// A source must have no inputs and exactly one output. PrimeOutput and
			// RetrieveColumnTokenPaths use only output 0.
			if (this.ComponentMetaData.InputCollection.Count > 0)
				return DTSValidationStatus.VS_ISCORRUPT;

			if (this.ComponentMetaData.OutputCollection.Count != 1)
				return DTSValidationStatus.VS_ISCORRUPT;


			if (this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
			{
				bool cancel = false;
				this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, @"No output columns have been defined.");
				return DTSValidationStatus.VS_NEEDSNEWMETADATA;
			}

			if (!this.ComponentMetaData.UsesDispositions)
			{
				bool cancel;
                this.ErrorSupport.FireError(-1073450961, out cancel);
				return DTSValidationStatus.VS_ISCORRUPT;
			}

			// Only the raw End Point property is checked here, before variables are replaced. A
			// value that resolves to an empty string at run time still passes.
			if (ComponentBase.GetCustomPropertyValueInCollection<string>(this.ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty) == string.Empty)
			{
				bool cancel = false;
				this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, @"End Point property has not been defined.");
				return DTSValidationStatus.VS_NEEDSNEWMETADATA;
			}

			return status;
		}
	}
}
