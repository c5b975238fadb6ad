/*
 * Reads Dynamics CRM records into a data flow as a source component with one output and no inputs.
 * At design time, SetupComponent creates the connection slot, custom properties and output.
 * ReinitializeMetaData then builds the external and output columns from the entity's fetch
 * attributes, and Validate checks the configuration. At run time the calls go in this order:
 * AcquireConnections opens _connection, SetupForExecute prepares either the paged fetch XML
 * template or the change-tracking column list plus the culture, and PrimeOutput pulls page after
 * page, converting each field through SetBufferValue. ReleaseConnections then closes the
 * connection.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Security;
using System.Xml;
using System.Linq;
using System.ComponentModel;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
using System.Text;

namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
   /// <summary>
   /// Names of the custom properties; each member's ToString() text is the key used in
   /// CustomPropertyCollection.
   /// </summary>
   internal enum DynamicsComponentProperties
   {
      BatchSize,
      FilterQuery,
      FetchMode,
      Entity,
      QueryXML
   }

   [EditorBrowsable(EditorBrowsableState.Never)]
   [DtsPipelineComponent(DisplayName = "TF Dynamics CRM Source", ComponentType = ComponentType.SourceAdapter, CurrentVersion = 1, LocalizationType = typeof(DynamicsSource), UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Dynamics.DynamicsSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", IconResource = "GarbeNix.TaskFactory.Components.Resources.DynamicsSource.ico")]
   [System.Runtime.InteropServices.ComVisible(false)]
   public class DynamicsSource : ComponentBase
   {
      // External Properties
      internal int BatchSize { get { return (int)base.ComponentMetaData.CustomPropertyCollection[DynamicsComponentProperties.BatchSize.ToString()].Value;} }
      /// <summary>
      /// Set only by AcquireConnections and cleared by ReleaseConnections, so it is null outside
      /// that window.
      /// </summary>
      internal DynamicsConnection Connection { get { return _connection; } }
      internal string Entity { get { return (string)ComponentMetaData.CustomPropertyCollection[DynamicsComponentProperties.Entity.ToString()].Value; } }
      /// <summary>
      /// Reads the QueryXML property, which holds extra fetch XML placed inside the entity element
      /// in Query mode.
      /// </summary>
      internal string FetchXML { get { return (string)ComponentMetaData.CustomPropertyCollection[DynamicsComponentProperties.QueryXML.ToString()].Value; } }
      public enum FetchModeEnum { EntityName, Query }
      internal FetchModeEnum FetchMode { get { return (FetchModeEnum)ComponentMetaData.CustomPropertyCollection[DynamicsComponentProperties.FetchMode.ToString()].Value; } }
      // tracking changes
      internal bool GetChanges { get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Get Changes"].Value); } }
      /// <summary>
      /// Returns null when no token variable is named, so the first change-tracking request is sent
      /// without a token; otherwise it returns the variable's current value as text, or null if the
      /// value is null.
      /// </summary>
      internal string GetChangesTokenVariableValue()
      {
         string variableName = ChangesTokenVariable;
         if (string.IsNullOrEmpty(variableName))
         {
            return null;
         }
         var value = GetVariableValue(variableName);
         var dataValue = value != null ? value.ToString() : null;
         return dataValue;
      }
      internal string ChangesTokenVariable { get { return (string)ComponentMetaData.CustomPropertyCollection["Changes Token Variable"].Value; } }
      /// <summary>
      /// Entity name seen at the last Validate or ReinitializeMetaData; ReinitializeMetaData
      /// compares against it to decide whether the user's column selection can be kept.
      /// </summary>
      private string _previousObject = string.Empty;

      private DynamicsConnection _connection;
      /// <summary>
      /// Paged fetch XML template with "{0}" for the page number and "{1}" for the paging cookie,
      /// built once in SetupForExecute.
      /// </summary>
      private string _mXmlQueryString;
      private CultureInfo _mCultureInfo;
      /// <summary>
      /// Attribute names sent with every change-tracking request, built once in SetupForExecute
      /// when Get Changes is on.
      /// </summary>
      private string[] _changeTrackingColumns;

      /// <summary>
      /// Maps each output column name to its position, skipping columns with no external metadata
      /// column (ID 0). Field and attribute names from the response are looked up here, so names
      /// absent from the map are ignored. A duplicate column name would make Dictionary.Add throw.
      /// </summary>
      private Dictionary<string, int> GetColumnIndexesList()
      {
         var outputColumnIndexes = new Dictionary<string, int>();
         var outColumns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
         var colCount = outColumns.Count;
         for (var i = 0; i < colCount; i++)
         {
            var column = outColumns[i];
            if (column.ExternalMetadataColumnID != 0)
            {
               outputColumnIndexes.Add(column.Name, i);
            }
         }
         return outputColumnIndexes;
      }
      private string BuildFetchQuery()
      {
         // Asks for every attribute of the entity; ReinitializeMetaData uses the result only to
         // discover column metadata.
         var fetchXml = String.Format(@"<fetch mapping='logical'><entity name='{0}'><all-attributes/></entity></fetch>", Entity);
         return fetchXml;
      }

      internal string ReplaceVariables(string value, bool convertDatesToUtc = true)
      {
          string regexPattern = @"@(([\$a-zA-Z0-9_]+::)?[a-zA-Z0-9_]+)";
         // Fast path: with no '@' there can be no variable reference, so the regex is skipped.
         if (!value.Contains("@"))
         {
            return value;
         }

         var r = new Regex(regexPattern);

         var matches = r.Matches(value);
         foreach (Match match in matches)
         {
            var variableName = match.Groups[1].Value;
            // GetVariableValue and GetVariable come from the base class and are called with the
            // name exactly as matched, namespace prefix included.
            string variableValue = Convert.ToString(GetVariableValue(variableName));

            //384790 - Use Check to see if var is of type Date....if so 
            // we need to convert the date in a valid filter value. if we don't then the date is sent as is and it breaks...
            if(GetVariable(variableName).DataType == TypeCode.DateTime)
            {
               if (convertDatesToUtc)
               {
                  // Example: a local time of 2:30 PM in a zone one hour ahead of UTC becomes
                  // "...T13:30:00Z" here.
                  DateTime dt = Convert.ToDateTime(variableValue);
                  dt = dt.ToUniversalTime();
                  variableValue = dt.ToString("yyyy-MM-ddTHH:mm:ssZ");
               }else
               {
                  DateTime dt = Convert.ToDateTime(variableValue);
                  variableValue = dt.ToString("yyyy-MM-ddTHH:mm:ssZ");
               }
            }

            // replace only whole variable references, so a longer variable name that starts
            // with the same text (e.g. "@MyTimeVariable::MyTime" next to "@MyTime") stays intact.
            value = Regex.Replace(value, match.Value.Replace("$", "\\$") + @"(?![a-zA-Z0-9_:])", variableValue.Replace("$", "$$"));
         }

         // Each Regex.Replace swaps every occurrence of a reference, so a variable used twice is
         // filled on its first match and later matches of it find nothing left to replace.
         return value;
      }

      /// <summary>
      /// Builds the paged fetch XML. The count comes from BatchSize, and the page and paging-cookie
      /// values stay as the literal "{0}" and "{1}". They are filled later with string.Format, so
      /// any other brace in the entity name would be read as a format item; query text braces are doubled.
      /// Example: BatchSize 500 and entity "account" give count='500' page='{0}'
      /// paging-cookie='{1}'.
      /// </summary>
      private string BuildQueryStatement()
      {
         var attributes = new StringBuilder(100);

         var outColumns =
             ComponentMetaData.OutputCollection[0].OutputColumnCollection;
         var colCount = outColumns.Count;
         for (var i = 0; i < colCount; i++)
         {
            var column = outColumns[i];
            // Only columns tied to external metadata are requested; an output column without one
            // has no CRM attribute behind it.
            if (column.ExternalMetadataColumnID == 0)
            {
               continue;
            }
            attributes.AppendFormat("<attribute name='{0}'/>", column.Name);
         }

         if (FetchMode == FetchModeEnum.Query)
         {
            // Variables are filled in before the braces are doubled, so braces that come from
            // variable values are escaped as well.
            attributes.Append(ReplaceVariables(FetchXML).Replace("{", "{{").Replace("}", "}}"));
         }

         var fetchXml = string.Format(@"<fetch mapping='logical' count='{0}' page='{1}' paging-cookie='{2}'><entity name='{3}'>{4}</entity></fetch>",
                                      BatchSize, "{0}", "{1}", Entity, attributes.ToString());

         return fetchXml;
      }

      /// <summary>
      /// Same set of linked columns as the fetch path, minus changetype and entityid, which are
      /// left out of the attribute list sent to ExecuteChangeTrackingRequest.
      /// </summary>
      private String[] BuildChangesetColumns()
      {
         var variableColumns =
            from IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection
            where column.ExternalMetadataColumnID != 0 && column.Name != "changetype" && column.Name != "entityid"
            select column.Name;

         return variableColumns.ToArray();
      }

      public override void AcquireConnections(object transaction)
      {
         // Cleared first so that any failure below leaves no connection from an earlier acquire
         // behind.
         _connection = null;

         IDTSRuntimeConnection100 connection;

         try
         {
            // The named lookup throws when SetupComponent's connection slot is missing; that is
            // reported as an error and rethrown as an HRESULT exception.
            connection = ComponentMetaData.RuntimeConnectionCollection["DYNAMICSCONNECTION"];
         }
         catch (Exception)
         {
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "DYNAMICSCONNECTION" });
            throw new PipelineComponentHResultException(-1071611878);
         }

         var connectionManager = connection.ConnectionManager;
         if (connectionManager == null)
         {
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { connection.ConnectionManagerID });
            throw new PipelineComponentHResultException(-1071611877);
         }

         try
         {
            // Both the cast to DynamicsConnection and Connect() are inside the try, so a wrong
            // connection manager type and a failed connect are reported the same way, with the
            // exception message as argument.
            _connection = (DynamicsConnection)connectionManager.AcquireConnection(null);
            _connection.Connect();
         }
         catch (Exception ex)
         {
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
            throw new PipelineComponentHResultException(-1071611876);
         }
      }

      /// <summary>
      /// The component keeps the inputs and outputs fixed: this method and the other Insert and
      /// Delete overrides below always fire an error and throw.
      /// </summary>
      public override void DeleteInput(int inputId)
      {
         bool cancel;
         ErrorSupport.FireError(-1071611888, out cancel);
         throw new PipelineComponentHResultException(-1071611888);
      }

      public override void DeleteOutput(int outputId)
      {
         bool cancel;
         ErrorSupport.FireError(-1071611887, out cancel);
         throw new PipelineComponentHResultException(-1071611887);
      }

      public override string DescribeRedirectedErrorCode(int iErrorCode)
      {
         // Only this one error code gets a description from the metadata; every other code yields
         // null.
         var msg = iErrorCode == -1071628257
                      ? ComponentMetaData.GetErrorDescription(iErrorCode)
                      : null;
         return msg;
      }

      public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputId)
      {
         bool cancel;
         ErrorSupport.FireError(-1071611890, out cancel);
         throw new PipelineComponentHResultException(-1071611890);
      }

      public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputId)
      {
         bool cancel;
         ErrorSupport.FireError(-1071611889, out cancel);
         throw new PipelineComponentHResultException(-1071611889);
      }

      public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
      {
         bool cancel;
         ErrorSupport.FireError(-1071611879, out cancel);
         throw new PipelineComponentHResultException(-1071611879);
      }

      protected override void FinalizeInput(int inputId)
      {
      }

      /// <summary>
      /// Compares the version stored in the package with CurrentVersion from the class attribute
      /// and does nothing when they match.
      /// </summary>
      protected override void UpgradeComponent(int version)
      {
         DtsPipelineComponentAttribute compAttribs;
         compAttribs = (DtsPipelineComponentAttribute)DtsPipelineComponentAttribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false);
         int currentVersion = compAttribs.CurrentVersion;
         if (currentVersion == ComponentMetaData.Version)
         {
            return;
         }  

         // Packages saved before version 1 lack the change-tracking properties, so they are added
         // with the same names and defaults that SetupComponent uses.
         if (ComponentMetaData.Version < 1)
         {
            // change tracking
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Get Changes", "Get the changes for an entity", false, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Changes Token Variable", "The variable that will contain the tracking changes token.", string.Empty, string.Empty, true);
         }

         // Stamped after the property additions so an upgraded package is not upgraded again.
         ComponentMetaData.Version = currentVersion;
      }

      protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
      {
      }

      protected override string InitialName
      {
         get { return "TF Dynamics CRM Source"; }
      }

      protected override string InitialDescription
      {
         get { return "Retrieve data from a Dynamic CRM entity"; }
      }

      /// <summary>
      /// Only one of the two is prepared, matching the branch PrimeOutput takes on the same
      /// GetChanges value; the other field keeps its previous value or null.
      /// </summary>
      protected override void SetupForExecute()
      {
         if (GetChanges)
         {
            _changeTrackingColumns = BuildChangesetColumns();
         }
         else
         {
            _mXmlQueryString = BuildQueryStatement();
         }

         // The culture from the component's LocaleID drives number and date parsing in
         // SetBufferValue.
         _mCultureInfo = CultureInfo.GetCultureInfo(ComponentMetaData.LocaleID);
      }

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

         if (buffers.Length < 1)
         {
            return;
         }

         // If we have no output buffers to write to, then we have no work to do.
         var buffer = buffers[0];
         if (buffer == null)
         {
            return;
         }

         // The map and the column collection are read once and reused for every row of every page.
         var outputColumnIndexes = GetColumnIndexesList();
         if (outputColumnIndexes == null)
         {
            return;
         }

         var outputs2 = ComponentMetaData.OutputCollection;
         if (outputs2 == null || outputs2.Count < 1)
         {
            return;
         }

         var outColumns = outputs2[0].OutputColumnCollection;
         if (outColumns == null)
         {
            return;
         }

         try
         {
            string resultSetXml = string.Empty;
            var pageNo = 1;
            var doc = new XmlDocument();
            // No resolver, so loading the response never fetches external entities or DTDs.
            doc.XmlResolver = null;

            if (GetChanges)
            {
               resultSetXml = _connection.ExecuteChangeTrackingRequest(Entity, _changeTrackingColumns, pageNo, BatchSize, GetChangesTokenVariableValue());
            }
            else
            {
               // The first page is number 1 with an empty cookie, e.g. page='1' paging-cookie=''.
               var pagingCookie = string.Format(_mXmlQueryString, pageNo, string.Empty);
               resultSetXml = _connection.ExecuteFetch(pagingCookie);
            }
            // An empty first response sends no rows, but the rowset is still ended below.
            if (!string.IsNullOrEmpty(resultSetXml))
            {
               doc.LoadXml(resultSetXml);

               while (true)
               {
                  if (doc.DocumentElement == null)
                  {
                     break;
                  }

                  var rows = doc.DocumentElement.ChildNodes;

                  // Each child of the root is one record, and each child of a record is one field.
                  foreach (XmlNode row in rows)
                  {
                     buffer.AddRow();
                     for (var i = 0; i < outColumns.Count; ++i)
                     {
                        // Every column starts as null, so fields missing from the record stay null
                        // instead of keeping values from another row.
                        buffer.SetNull(i);
                     }
                     var fields = row.ChildNodes;

                     foreach (XmlElement field in fields)
                     {
                        int colIndex;
                        if (!outputColumnIndexes.TryGetValue(field.Name, out colIndex))
                        {
                           continue;
                        }

                        var column = outColumns[colIndex];

                        // Conversion errors fail the whole component only when the column's
                        // ErrorRowDisposition is RD_FailComponent; under any other disposition the
                        // error is fired and the row continues with the next field.
                        try
                        {
                           // When a field element has no text, its attributes are checked instead.
                           // The element name plus the attribute name is fixed up into a column
                           // name. If that name is an output column and the attribute has a value,
                           // the value is written into that column.
                           if (!string.IsNullOrEmpty(field.InnerText))
                           {
                              SetBufferValue(buffer, colIndex, column, field.InnerText);
                           }
                           else
                           {
                              // Example: an empty field element "ownerid" with an attribute "name"
                              // is looked up as FixAttributeName("ownerid" + "name"); when that
                              // output column exists and the attribute is not empty, the attribute
                              // value is written there.
                              foreach (XmlAttribute a in field.Attributes)
                              {
                                 string name = DynamicsConnection.FixAttributeName(field.Name + a.Name);
                                 int attributeIndex;
                                 // See if we are an output column
                                 if (outputColumnIndexes.TryGetValue(name, out attributeIndex) && !string.IsNullOrEmpty(a.Value))
                                 {
                                    SetBufferValue(buffer, attributeIndex, outColumns[attributeIndex], a.Value);
                                 }
                              }
                           }

                        }
                        catch (Exception ex)
                        {
                           bool cancel;
                           ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { string.Format(@"Failed to process row. Last column was '{0}'. Exception was '{1}'.", column.Name, ex.Message) });
                           if (column.ErrorRowDisposition == DTSRowDisposition.RD_FailComponent)
                           {
                              throw;
                           }
                        }
                     }
                  }

                  // Paging stops unless the root's morerecords attribute is exactly "1".
                  if (doc.DocumentElement.GetAttribute("morerecords") != "1")
                  {
                     break;
                  }

                  pageNo++;

                  if (GetChanges)
                  {
                     // The token is XML-escaped before it is stored and sent with the next
                     // request; an absent data-token attribute makes this line throw, and the
                     // outer handler fails the component.
                     string dataToken = SecurityElement.Escape(doc.DocumentElement.Attributes["data-token"].Value);
                     if (!string.IsNullOrEmpty(ChangesTokenVariable))
                     {
                        // The variable is updated after every page, so it holds the latest token
                        // even if a later page fails.
                        SetVariable(ChangesTokenVariable, dataToken);
                     }
                     
                     resultSetXml = _connection.ExecuteChangeTrackingRequest(Entity, _changeTrackingColumns, pageNo, BatchSize, dataToken);
                  }
                  else
                  {
                     // The paging cookie is escaped because it is placed inside the single-quoted
                     // paging-cookie attribute of the template.
                     resultSetXml = _connection.ExecuteFetch(string.Format(_mXmlQueryString, pageNo, SecurityElement.Escape(doc.DocumentElement.Attributes["paging-cookie"].Value)));
                  }
                  doc.LoadXml(resultSetXml);
               }

               // After the last page, the final page's token is stored so the next run can ask
               // only for changes made since this one.
               if (GetChanges)
               {
                  // grab the token out....
                  string dataToken = SecurityElement.Escape(doc.DocumentElement.Attributes["data-token"].Value);
                  if (!string.IsNullOrEmpty(ChangesTokenVariable))
                  {
                     SetVariable(ChangesTokenVariable, dataToken);
                  }
               }

            }
            // Reached also when the first response was empty, so the downstream always sees the
            // end of the rowset.
            buffer.SetEndOfRowset();
         }
         catch (Exception ex)
         {
            // Any failure, including a rethrown row error, is reported twice, first with the full
            // exception text and then with the component's identity, and the component fails.
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.ToString() });
            ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] { ComponentMetaData.IdentificationString });
            throw new PipelineComponentHResultException(-1071607563);
         }
      }

      /// <summary>
      /// Converts the text of a field or attribute into the column's data type using _mCultureInfo,
      /// and writes it to the buffer at colIndex.
      /// </summary>
      private void SetBufferValue(PipelineBuffer buffer, int colIndex, IDTSOutputColumn100 column, string value)
      {
         switch (column.DataType)
         {
            case DataType.DT_I4:
               buffer[colIndex] = Convert.ToInt32(value, _mCultureInfo);
               break;
            case DataType.DT_R8:
               buffer[colIndex] = Convert.ToDouble(value, _mCultureInfo);
               break;
            case DataType.DT_BOOL:
               // Only "1" or "true" in any letter case gives true; every other text gives false.
               buffer[colIndex] = value.Equals("1") || value.ToLower().Equals("true");
               break;
            case DataType.DT_DECIMAL:
            case DataType.DT_NUMERIC:
               // NumberStyles.Any accepts signs, thousands separators, currency symbols and
               // exponents according to _mCultureInfo.
               buffer[colIndex] = decimal.Parse(value, NumberStyles.Any, _mCultureInfo);
               break;
            case DataType.DT_DBDATE:
            case DataType.DT_DBTIMESTAMP:
               buffer[colIndex] = Convert.ToDateTime(value, _mCultureInfo);
               break;
            case DataType.DT_BYTES:
            case DataType.DT_IMAGE:
               // Binary columns expect base64 text; anything else throws FormatException.
               buffer[colIndex] = Convert.FromBase64String(value);
               break;
            case DataType.DT_GUID:
               buffer[colIndex] = new Guid(value);
               break;
            default:
               try
               {
                  // Strings and every type not listed above are assigned as text and left to the
                  // buffer to convert.
                  buffer[colIndex] = value;
               }
               catch (DoesNotFitBufferException)
               {
                  // Too-long text is truncated only for activity-party columns; for any other
                  // column the overflow is rethrown.
                  if (!_connection.IsActivityPartyType(column.Name))
                  {
                     throw;
                  }

                  var attributeString = new StringBuilder(value.Substring(0, column.Length));

                  var lastColonIndex = attributeString.ToString().LastIndexOf(';');

                  if (lastColonIndex < 0)
                  {
                     attributeString.Remove(0, attributeString.Length);
                  }
                  else
                  {
                     attributeString.Remove(lastColonIndex, attributeString.Length - lastColonIndex);
                  }

                  buffer[colIndex] = attributeString.ToString();

                  ComponentMetaData.FireWarning(0, "TF Dynamics Source", string.Format("Data sent to output column \"{0}\" was truncated.", column.Name), string.Empty, 0);
               }
               break;
         }
      }
      

      protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
      {
      }

      protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
      {
      }

      /// <summary>
      /// Runs when the component is first added; UpgradeComponent keeps older packages in line with
      /// the properties made here.
      /// </summary>
      protected override void SetupComponent()
      {
         ComponentMetaData.UsesDispositions = true;
         ComponentMetaData.Description = "Retrieve data from a Dynamics CRM entity";
         ComponentMetaData.ContactInfo = "Dynamics Source;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.examplesoftware.example;support@examplesoftware.example";


         // Add Connection Manager
         //
         var connection = ComponentMetaData.RuntimeConnectionCollection.New();
         // AcquireConnections looks the connection up by this exact name.
         connection.Name = "DYNAMICSCONNECTION";
         connection.Description = "Connection to the Dynamics CRM Server";

         // Add Custom Properties
         //
         var query = ComponentMetaData.CustomPropertyCollection.New();
         query.Name = DynamicsComponentProperties.FilterQuery.ToString();
         query.Value = string.Empty;

         var batchSize = ComponentMetaData.CustomPropertyCollection.New();
         batchSize.Name = DynamicsComponentProperties.BatchSize.ToString();
         // Default of 500 rows per page; Validate accepts 1 through 5000.
         batchSize.Value = 500;
         batchSize.Description = "The maximum number of records to retrieve per round trip to the dynamics server";

         var mode = ComponentMetaData.CustomPropertyCollection.New();
         mode.Name = DynamicsComponentProperties.FetchMode.ToString();
         mode.Value = FetchModeEnum.EntityName;
         // Lets the designer show the fetch mode as a choice between the two enum values.
         mode.TypeConverter = typeof(FetchModeEnum).AssemblyQualifiedName;
         mode.Description = "How will data be retrieved from the entity. Name or Xml Query?";

         var entity = ComponentMetaData.CustomPropertyCollection.New();
         entity.Name = DynamicsComponentProperties.Entity.ToString();
         entity.Value = string.Empty;
         entity.Description = "Name of the entity to retrieve data from";
         // CPET_NOTIFY allows this property to be set by an expression.
         entity.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

         var queryXml = ComponentMetaData.CustomPropertyCollection.New();
         queryXml.Name = DynamicsComponentProperties.QueryXML.ToString();
         queryXml.Value = string.Empty;
         queryXml.Description = "The XML Query";
         queryXml.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

         var getChanges = ComponentMetaData.CustomPropertyCollection.New();
         getChanges.Name = "Get Changes";
         getChanges.Value = false;
         getChanges.Description = "Get the changes for an entity";
         getChanges.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

         var changesTokenVariable = ComponentMetaData.CustomPropertyCollection.New();
         changesTokenVariable.Name = "Changes Token Variable";
         changesTokenVariable.Value = string.Empty;
         changesTokenVariable.Description = "The variable that will contain the tracking changes token.";
         changesTokenVariable.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

         // Add Output
         // 
         ComponentMetaData.OutputCollection.New();
         ComponentMetaData.OutputCollection[0].Name = "Dynamics Source Output";
         // Output columns are tied to external metadata columns, and only tied columns are fetched
         // and filled.
         ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
         ComponentMetaData.ValidateExternalMetadata = true;
      }

      /// <summary>
      /// Names of the output columns as they are now, used to keep the user's selection across a
      /// metadata refresh.
      /// </summary>
      IList<String> GetCurrentOutputColumns()
      {
         var columns = new List<string>();

         foreach (IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
         {
            columns.Add(column.Name);
         }
         return columns;
      }

      /// <summary>
      /// Rebuilds both column collections from the attributes the connection reports for Entity;
      /// _connection must already be acquired, or the GetFetchAttributes call fails.
      /// </summary>
      public override void ReinitializeMetaData()
      {
         base.ReinitializeMetaData();

         var output = ComponentMetaData.OutputCollection[0];

         IList<String> currentOutputColumns = null;
         
         // The existing selection is kept only when the entity is unchanged and columns already
         // exist; after an entity change, every readable attribute gets an output column.
         if (_previousObject == Entity && output.OutputColumnCollection.Count > 0)
         {
            currentOutputColumns = GetCurrentOutputColumns();
         }
         _previousObject = Entity;
         
         var fetchXml = BuildFetchQuery();
         IDynamicsAttribute[] attributes = _connection.GetFetchAttributes(fetchXml);

         // sort by fetch name:
         Array.Sort(attributes, (x, y) => string.Compare(x.FetchName, y.FetchName));

         output.OutputColumnCollection.RemoveAll();
         output.ExternalMetadataColumnCollection.RemoveAll();

         foreach (var attribute in attributes)
         {
            // Unreadable attributes get neither an external nor an output column.
            if (attribute.IsReadable)
            {
               var attributeName = attribute.FetchName;

               //Validate name
               if (String.IsNullOrEmpty(attributeName))
               {
                  bool cancel;
                  ErrorSupport.FireError(-1071615978, out cancel);
                  throw new PipelineComponentHResultException(-1071615978);
               }

               // Create columns
               var dataType = (DataType)attribute.AttributeDataType;
               var length = attribute.Length;
               var precision = attribute.Precision;
               var scale = attribute.Scale;
               // Code page 0 on every column; the attribute supplies only type, length, precision
               // and scale.
               const  int codepage = 0;

               var externalMetadataColumn = output.ExternalMetadataColumnCollection.New();
               externalMetadataColumn.Name = attributeName;
               externalMetadataColumn.DataType = dataType;
               externalMetadataColumn.Length = length;
               externalMetadataColumn.Precision = precision;
               externalMetadataColumn.Scale = scale;
               externalMetadataColumn.CodePage = codepage;

               // The columns only need to be added if this is the first time through. The columns may change if the table
               // selection is changed at design time. This will cause the external column collection to be recereated. 
               var addOutputColumn = true;
               if (currentOutputColumns != null)
               {
                  // Each external column is still created, but it gets an output column only if
                  // one with that name existed before the refresh.
                  addOutputColumn = currentOutputColumns.Contains(externalMetadataColumn.Name);
               }

               if (addOutputColumn)
               {
                  var outputColumn = output.OutputColumnCollection.New();
                  outputColumn.Name = attributeName;
                  outputColumn.SetDataTypeProperties(dataType, length, precision, scale, codepage);

                  outputColumn.ExternalMetadataColumnID = externalMetadataColumn.ID;

                  // Conversion errors and truncation fail the component by default; PrimeOutput
                  // reads ErrorRowDisposition to decide whether a row error stops the run.
                  outputColumn.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
                  outputColumn.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent;
                  outputColumn.ErrorOrTruncationOperation = "DynamicsSource";
               }
            }
         }

         // Configure the synchronous Input ID
         output.ExclusionGroup = 0;
         // 0 marks the output as asynchronous, since it has no input to follow.
         output.SynchronousInputID = 0;
      }

      public override void ReleaseConnections()
      {
         // Safe to call twice: the null check and the reset mean a second call does nothing.
         if (_connection != null)
         {
            _connection.Close();
            _connection = null;
         }
      }

      public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
      {
         var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);
         if (output == null)
         {
            throw new System.Runtime.InteropServices.COMException("Unable to find Output.");
         }

         var column = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);
         if (column == null)
         {
            throw new System.Runtime.InteropServices.COMException("Unable to find Output Column.");
         }

         // The current type settings are saved so that a rejected change can be undone before the
         // error is rethrown.
         var dataType_save = column.DataType;
         var length_save = column.Length;
         var precision_save = column.Precision;
         var scale_save = column.Scale;
         var codepage_save = column.CodePage;

         try
         {
            column.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
         }
         catch (System.Runtime.InteropServices.COMException ex)
         {
            bool cancel;
            ErrorSupport.FireError(ex.ErrorCode, out cancel);

            column.SetDataTypeProperties(dataType_save, length_save, precision_save, scale_save, codepage_save);
            throw;
         }
      }

      public override DTSValidationStatus Validate()
      {
         // Runs before any other check, so a failed license check stops validation first.
         Licensing.CheckLicense("IsDynamicsSourceEnabled");
         var status = base.Validate();
         // A corrupt result from the base class is returned at once, before the checks below.
         if (status == DTSValidationStatus.VS_ISCORRUPT)
         {
            return status;
         }

         // Validate InputCollection
         //
         if (ComponentMetaData.InputCollection.Count != 0)
         {
            return DTSValidationStatus.VS_ISCORRUPT;
         }

         // Validate OutputCollection
         //
         if (ComponentMetaData.OutputCollection.Count != 1)
         {
            return DTSValidationStatus.VS_ISCORRUPT;
         }

         // Validate UsesDispositions
         //
         if (!ComponentMetaData.UsesDispositions)
         {
            bool success;
            ErrorSupport.FireError(-1073450961, out success);
            return DTSValidationStatus.VS_ISCORRUPT;
         }

         // Check if we need external metadata.
         if (!ComponentMetaData.ValidateExternalMetadata)
         {
            return status;
         }

         var fetchMode = FetchMode;
         switch (fetchMode)
         {
            case FetchModeEnum.EntityName:
               if (string.IsNullOrEmpty(Entity))
               {
                  bool cancel;
                  ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Entity not specified." });
                  return DTSValidationStatus.VS_NEEDSNEWMETADATA;
               }
               break;
            case FetchModeEnum.Query:
               if (string.IsNullOrEmpty(FetchXML))
               {
                  bool cancel;
                  ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "The FetchMode is set to Query but the QueryXML property is empty." });
                  return DTSValidationStatus.VS_NEEDSNEWMETADATA;
               }
               break;
         }

         // Recorded here so that a later ReinitializeMetaData for the same entity keeps the user's
         // columns.
         _previousObject = Entity;

         // A size outside 1 to 5000 fires an error but does not return early, so the column checks
         // below still run.
         if (BatchSize <= 0 || BatchSize > 5000)
         {
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1071636447, out cancel, new object[] { "BatchSize" });
            status = DTSValidationStatus.VS_NEEDSNEWMETADATA;
         }

         // No external columns means metadata was never loaded, so the component is broken.
         if (ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.Count == 0)
         {
            return DTSValidationStatus.VS_ISBROKEN;
         }
         // Warn when an output column is shorter than its external column.
         var columns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
         var externalColumns = ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection;

         foreach (IDTSOutputColumn100 column in columns)
         {
            // Assumes each output column is tied to an external column; GetObjectByID is called
            // with whatever ID the column holds.
            var externalColumn = externalColumns.GetObjectByID(column.ExternalMetadataColumnID);
            if (column.Length < externalColumn.Length)
            {
               ComponentMetaData.FireWarning(0, "TF Dynamics Source", string.Format("Data sent to output column \"{0}\" may be truncated during execution.", column.Name), string.Empty, 0);
               // One warning is enough, so the loop stops at the first column that is too short.
               break;
            }
         }

         return status;
      }
   }
}
