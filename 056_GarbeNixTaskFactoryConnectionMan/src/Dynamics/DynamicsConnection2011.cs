using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Microsoft.Win32;
using System.IO;
using System.Net;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011;

using Attribute = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Attribute;
using AttributeCollection = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeCollection;
using ColumnSet = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ColumnSet;
using Entity = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Entity;
using EntityMetadata = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata;
using EntityReference = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityReference;
using ExecuteMultipleResponseItem = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ExecuteMultipleResponseItem;
using ExecuteMultipleSettings = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ExecuteMultipleSettings;
using FetchExpression = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.FetchExpression;
using Money = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Money;
using OptionMetadata = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OptionMetadata;
using OptionSetValue = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OptionSetValue;
using OrganizationRequest = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OrganizationRequest;
using OrganizationService = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OrganizationServiceClient;
using PagingInfo = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PagingInfo;
using PicklistAttributeMetadata = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PicklistAttributeMetadata;
using RetrieveAttributeRequest = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RetrieveAttributeRequest;
using RetrieveOrganizationsRequest = GarbeNix.TaskFactory.Dynamics.Dynamics2011.RetrieveOrganizationsRequest;
using RetrieveOrganizationsResponse = GarbeNix.TaskFactory.Dynamics.Dynamics2011.RetrieveOrganizationsResponse;
using StatusAttributeMetadata = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StatusAttributeMetadata;
using StateAttributeMetadata = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StateAttributeMetadata;

using GarbeNix.TaskFactory.ConnectionManagers.Dynamics.Entities;
using System.Linq.Expressions;
using System.Globalization;
using System.Security.Cryptography;
using System.Data.SqlTypes;
using System.Security;
using System.Web;


namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Facilitates a connection to a Dynamics CRM 2011 system
    /// </summary>
    internal class DynamicsConnection2011
    {
        #region Fields

        /// <summary>
        /// Supplies connection settings, the entity metadata cache and type-code lookups; this
        /// class never creates it.
        /// </summary>
        DynamicsConnection _connection;
        /// <summary>
        /// Set by Connect and released by Close or by a failed Connect.
        /// </summary>
        DiscoveryServiceClient _disco;
        /// <summary>
        /// Filled by Connect from the discovery service; GetOrganizations and GetOrganizationDetail
        /// assume Connect has run first.
        /// </summary>
        OrganizationDetail[] _organizations;
        /// <summary>
        /// Stays null when Connect runs without an organization name, so every method that executes
        /// requests needs a named organization.
        /// </summary>
        OrganizationService _service;
        const string ERROR_PROPERTY_NOT_FOUND = "Property '{0}' was not found.";
        const string ERROR_INVALID_ORGANIZATION = "Invalid organization was specified. Enter a valid organization.";
        /// <summary>
        /// Pulls the SOAP envelope out of an exception message; the greedy pattern runs to the last
        /// closing envelope tag in the text.
        /// </summary>
        const string SoapEnvelopeRegexString = @"<S:Envelope.*>([\w|\W])*</S:Envelope>";
        const string SoapErrorReasonXPathString = ".//S:Reason";
        /// <summary>
        /// The psf prefix only resolves if the envelope root declares it, because
        /// TryParseFailureMessage registers prefixes from the root attributes alone.
        /// </summary>
        const string SoapErrorDetailXPathString = ".//psf:internalerror/psf:text";

        /// <summary>Does not update the statecode</summary>
        private static string[] _customCreateEntities = new string[] { "campaignactivityitem", "campaignitem", "listmember" };
        /// <summary>
        /// These names are attribute names, not entity names. Each one triggers a separate request
        /// after the main update, in this order.
        /// </summary>
        private static string[] customUpdateEntities = new string[] {"statecode", "ownerid",  "parentsystemuserid"
                                                                     , "businessunitid" , "parentbusinessunitid" };

        #endregion Fields

        #region Constructor

        /// <summary>
        /// Constructs a new DynamicsConnection object.
        /// </summary>
        /// <param name="connection">The base dynamics connection</param>
        public DynamicsConnection2011(DynamicsConnection connection)
        {
            _connection = connection;
        }

        #endregion Constructor

        #region Utility Functions

        /// <summary>
        /// Returns the value of the first attribute whose key matches case-insensitively, or null
        /// when none does. A stored null value looks the same as a missing key.
        /// </summary>
        private object GetAttributeByName(AttributeCollection attributes, string attrName)
        {
            // Matching ignores case, so "OwnerId" finds "ownerid".
            var index = attributes.FindIndex(item => item.Key.Equals(attrName, StringComparison.OrdinalIgnoreCase));

            return (index == -1) ? null : attributes[index].Value;
        }


        /// <summary>
        /// Find the first record that matches the entity.
        /// </summary>
        /// <param name="entity">The entity to search for records matching</param>
        /// <returns></returns>
        private Entity FindMatchingRecord(IDynamicsEntity entity)
        {
            // Asks the server for duplicates of the entity as built and returns only the first
            // match, or null when there is none.
            Entity foundEntity = null;
            OrganizationRequest req = new OrganizationRequest();
            req.RequestName = "RetrieveDuplicates";

            //New in 2013, but works in 2011, so should be safe to put it here for both for now.
            req["MatchingEntityName"] = entity.Name;

            //Entity
            req["BusinessEntity"] = entity.CreateEntityWithProperties(string.Empty);

            //PagingInfo
            PagingInfo pagingInfo = new PagingInfo();
            // Requesting one record on page 1 keeps the call small, because callers only use the
            // first match.
            pagingInfo.Count = 1;
            pagingInfo.PageNumber = 1;
            req["PagingInfo"] = pagingInfo;

            // Throws if the response has no DuplicateCollection of this type, since the cast is
            // not guarded.
            EntityCollection ec = (EntityCollection)_service.Execute(req)["DuplicateCollection"];

            if (ec.Entities.Length > 0) 
                foundEntity = ec.Entities[0];

            return foundEntity;
        }

        /// <summary>
        /// Get dynamic entity reference from an entity
        /// </summary>
        /// <param name="entity">The entity that contains the attribute</param>
        /// <param name="attribute">The attribute used to determine the reference</param>
        /// <param name="defaultType">The default dynamic entity</param>
        /// <returns>Returns a string containing the dynamic entity the attribute represents</returns>
        private string GetEntityReferenceName(Entity entity, string attribute, string defaultType)
        {
            // The reference type is looked for first in "<attr>type", then in
            // "<attr>objecttypecode". For example, "regardingobjectid" is checked as
            // "regardingobjectidtype".
            string typeAttr = DynamicsConnection.FixAttributeName(attribute + "type");
            object typeCodeObj = GetAttributeByName(entity.Attributes, typeAttr);
            if (null == typeCodeObj)
            {
                typeAttr = DynamicsConnection.FixAttributeName(attribute + "objecttypecode");
                typeCodeObj = GetAttributeByName(entity.Attributes, typeAttr);
            }
            if (null == typeCodeObj)
            {
                 // If neither type attribute is present, the reference keeps the logical name
                 // passed in.
                 return defaultType;
            }

            int typeCode = -1;
            // Accepts a numeric value or a numeric string first. An OptionSetValue fails to parse
            // as text and is handled by the next check.
            if (!int.TryParse(Convert.ToString(typeCodeObj), out typeCode))
            {
                if (typeCodeObj is OptionSetValue)
                {
                    typeCode = ((OptionSetValue)typeCodeObj).Value;
                }
                else {
                    // Any other type, such as a logical-name string, is rejected rather than
                    // guessed.
                    throw new Exception("Unhandled entity reference type: " + typeCodeObj.ToString());
                }
            }
            return _connection.GetEntityFromTypeCode(typeCode);
        }

        /// <summary>
        /// Get an organization detail instance that matches the connection string organization name
        /// </summary>
        /// <returns>An organization detail instance that matches the connection string organization name</returns>
        private OrganizationDetail GetOrganizationDetail()
        {
            // Organizations are matched on friendly name, ignoring case; the first match wins if
            // names repeat.
            OrganizationDetail detail = Array.Find(_organizations, item =>
                item.FriendlyName.Equals(_connection.OrganizationName, StringComparison.OrdinalIgnoreCase));

            if (null == detail)
                throw new Exception(ERROR_INVALID_ORGANIZATION);

            return detail;
        }

        /// <summary>
        /// Does the specified Security Privilege exist in a array of privileges
        /// </summary>
        /// <param name="privs">Array of Privileges to check against</param>
        /// <param name="privType">The privilege to check the array for</param>
        /// <returns>True if the Privilege exists in the array, otherwise false</returns>
        private bool DoesPrivilegeExist(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.SecurityPrivilegeMetadata[] privs, PrivilegeType privType)
        {
            // The check is for an exact privilege type. A combined flags value only matches an
            // entry with the same combined value.
            return Array.Exists(privs, item => item.PrivilegeType == privType);
        }

        /// <summary>
        /// Set the index look-up reference property values
        /// </summary>
        private void SetReferencePropertyValues(Entity entity)
        {
            // Rewrites the logical name on every EntityReference attribute in place, using the
            // sibling type attributes. Callers run this before sending Create or Update.
            foreach (GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object> attribute in entity.Attributes)
            {
                var entityRef = attribute.Value as EntityReference;
                if (null != entityRef)
                {
                    entityRef.LogicalName = GetEntityReferenceName(entity, attribute.Key, entityRef.LogicalName);
                }
            }
        }

        #endregion Utility functions

        #region Functions

        /// <summary>
        /// Create an entity dictionary
        /// </summary>
        /// <returns>Returns an entity cache dictionary</returns>
        public Dictionary<string, DynamicsConnection.EntityCache> CreateEntityCacheDictionary() 
        {
            // The result is keyed by logical name; a later entry with the same name replaces an
            // earlier one.
            Dictionary<string, DynamicsConnection.EntityCache> entityDictionary = new Dictionary<string, DynamicsConnection.EntityCache>();

            // create request
            OrganizationRequest req = new OrganizationRequest();
            req.RequestName = "RetrieveAllEntities";
            // Reads published metadata only, so unpublished customizations are not listed.
            req["RetrieveAsIfPublished"] = false;
            // Attributes are left out to keep this call light; GetEntityAttributes fetches them
            // for one entity at a time.
            req["EntityFilters"] = EntityFilters.Entity | EntityFilters.Privileges | EntityFilters.Relationships;

            // execute request
            object[] entities = (object[])_service.Execute(req)["EntityMetadata"];

            // fill the entity dictionary
            foreach (EntityMetadata data in entities)
            {
                DynamicsConnection.EntityCache cache = new DynamicsConnection.EntityCache();
                cache.Metadata = data;
                cache.Name = data.LogicalName;
                cache.PrimaryKey = data.PrimaryIdAttribute;

                // The primary key name is cached here and used by every update, delete and upsert
                // path.
                entityDictionary[cache.Name] = cache;
            }

            // return the dictionary
            return entityDictionary;
        }

        /// <summary>
        ///  Close the connection and call dispose.
        /// </summary>
        public void Close()
        {
            // Both clients are released and nulled, so calling Close again, or before Connect,
            // does nothing.
            if (_service != null)
            {
                _service.Dispose();
                _service = null;
            }
            if (_disco != null)
            {
                _disco.Dispose();
                _disco = null;
            }
        }

        /// <summary>
        /// Look up the path to the install folder
        /// </summary>
        private string GetPWInstallFolder()
        {
            // Falls back to the root of C: when the registry value is missing. Only the directory
            // part of the stored file path is used.
            return Path.GetDirectoryName((string)Registry.GetValue(
                @"HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "AddressRefFile", @"C:\"));
        }

        /// <summary>
        /// Connect to the dynamics server
        /// </summary>
        public void Connect()
        {
            // A null proxy is passed to both clients when no proxy host is configured.
            WebProxy proxySettings = null;
            if (!string.IsNullOrEmpty(_connection.ProxyHost))
            {
                proxySettings = new WebProxy(_connection.ProxyHost, _connection.ProxyPort);

                // With no proxy user, the proxy uses the process's default credentials instead of
                // an anonymous login.
                if (string.IsNullOrEmpty(_connection.ProxyUser))
                {
                    proxySettings.UseDefaultCredentials = true;
                }
                else
                {
                    proxySettings.Credentials = new NetworkCredential(_connection.ProxyUser, _connection.ProxyPassword);
                }
            }

            // create the discovery service connection
            _disco = new DiscoveryServiceClient();
            _disco.DeviceFolder = GetPWInstallFolder();
            // The discovery URL is built from the host and the fixed 2011 path, with https as the
            // scheme passed to FormatURL.
            _disco.ServerUrl = DynamicsConnection.FormatURL(string.Format("{0}/XRMServices/2011/Discovery.svc", _connection.ServerHost), "https");
            _disco.Username = _connection.ServerUser;
            _disco.Password = _connection.ServerPassword;
            // The configured timeout is in seconds; it is multiplied by 1000 here, so 30 becomes
            // 30000.
            _disco.ConnectionTimeout = _connection.ServerTimeout * 1000;
            _disco.UseUnsafeAuthentication = _connection.UseConnectionSharing;
            _disco.Proxy = proxySettings;

            try
            {
                // get the list of organizations
                RetrieveOrganizationsRequest orgRequest = new RetrieveOrganizationsRequest();
                RetrieveOrganizationsResponse response = (RetrieveOrganizationsResponse)_disco.Execute(orgRequest);
                // Organizations are listed even without an organization name, so a caller can list
                // them before choosing one.
                _organizations = response.Details.ToArray();

                // make sure the organization is supplied
                if (!string.IsNullOrEmpty(_connection.OrganizationName))
                {
                    // get the specified organization detail
                    OrganizationDetail detail = GetOrganizationDetail();

                    // get the organization web service url
                    string url = string.Empty;
                    // If no OrganizationService endpoint is listed, the URL stays empty and the
                    // WhoAmI call below fails.
                    foreach (System.Collections.Generic.KeyValuePair<EndpointType, string> endpoint in detail.Endpoints)
                    {
                        if (endpoint.Key == GarbeNix.TaskFactory.Dynamics.Dynamics2011.EndpointType.OrganizationService)
                        {
                            url = endpoint.Value;
                            break;
                        }
                    }

                    // create the organization service connection
                    _service = new OrganizationService();
                    // The organization client copies the discovery client's credentials, timeout
                    // and proxy, so both always use the same settings.
                    _service.DeviceFolder = GetPWInstallFolder();
                    _service.Url = url;
                    _service.Username = _disco.Username;
                    _service.Password = _disco.Password;
                    _service.Timeout = _disco.ConnectionTimeout;
                    _service.UnsafeAuthenticatedConnectionSharing = _disco.UseUnsafeAuthentication;
                    _service.Proxy = _disco.Proxy;


                    // test the connection to detect any errors
                    OrganizationRequest whoAmIRequest = new OrganizationRequest();
                    // WhoAmI changes nothing and is sent only so bad credentials or a bad URL fail
                    // here rather than on the first real write.
                    whoAmIRequest.RequestName = "WhoAmI";
                    _service.Execute(whoAmIRequest);
                }
            }
            catch (Exception ex)
            {
                // On any failure both clients are released, so no half-open connection is left
                // behind.
                _disco.Dispose();
                _disco = null;

                if (_service != null)
                {
                    _service.Dispose();
                    _service = null;
                }

                string failureMessage = string.Empty;
                // If the message holds a SOAP fault, the server's reason text replaces it.
                // Otherwise the original exception is rethrown with its stack intact.
                if(TryParseFailureMessage( ex.Message , ref failureMessage) )
                {
                    throw new Exception(failureMessage);
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Parse a message to try to pull out the real exception
        /// </summary>
        /// <param name="message">The message to be parsed</param>
        /// <param name="failureMessage">the resulting failure message</param>
        private bool TryParseFailureMessage(string message, ref string failureMessage)
        {
            // Returns false when the message has no envelope, the XML fails to parse, or there is
            // no Reason node; failureMessage is then left unusable.
            Regex rx = new Regex( SoapEnvelopeRegexString );
            string receivedData = rx.Match(message).ToString();
            XmlDocument xmlDocument = new XmlDocument();

            if (string.IsNullOrEmpty(receivedData))
            {
                return false;
            }

            try
            {
                xmlDocument.LoadXml(receivedData);
                XmlElement rootDocument = xmlDocument.DocumentElement;
                if (null == rootDocument)
                {
                    return false;
                }

                XmlNamespaceManager ns = new XmlNamespaceManager(xmlDocument.NameTable);
                // Prefixes are taken only from the root's attributes, such as xmlns:S. A prefix
                // declared lower in the tree cannot be used in the XPath queries.
                foreach (XmlAttribute attr in rootDocument.Attributes)
                {
                    // For an xmlns:S attribute LocalName is "S", which the XPath strings use. A
                    // plain xmlns attribute registers under the name "xmlns".
                    ns.AddNamespace(attr.LocalName, attr.Value);
                }

                XmlNode reason = rootDocument.SelectSingleNode(SoapErrorReasonXPathString, ns);
                XmlNode errorInformation = rootDocument.SelectSingleNode(SoapErrorDetailXPathString, ns);
                if (null == reason)
                {
                    return false;
                }

                failureMessage = reason.InnerText;
                
                //  try to append the error message if it exists
                if (null == errorInformation)
                {
                    return true;
                }
                // The result is shaped like "reason: detail" when the internal error text is
                // present.
                failureMessage = failureMessage + ": " + errorInformation.InnerText;
                
                return true;
            }
            catch 
            {
                // Any parse or XPath failure is treated as no fault found, so the caller rethrows
                // the original exception.
                failureMessage = string.Empty;
                return false;
            }
        }






        /// <summary>
        /// Gets the update method to execute for a multiple execute
        /// </summary>
        /// <param name="entity">The entity to update</param>
        /// <param name="detectDuplicate">Whether or not to detect duplicate records</param>
        /// <returns>Returns The OrganizationRequest to execute</returns>
        public ExecuteMultipleAction GetUpdateActionForMultipleExecute(IDynamicsEntity entity,
            bool detectDuplicate)
        {
            // Returns null when the record has no fields besides its key and no child requests.
            // If only child requests remain, the first one becomes the action's request.
            ExecuteMultipleAction action = null;
            var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];
            // The key must already be set on the incoming entity; an update never looks the record
            // up.
            object primaryKeyObj = entity.GetEntityPropertyValue(cache.PrimaryKey);
            if (null == primaryKeyObj)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, cache.PrimaryKey));
            }

            // Throws FormatException if the key value is not a valid Guid string.
            Guid primaryKey = new Guid(primaryKeyObj.ToString());
            Entity dynamicEntity = (Entity)entity.CreateEntityWithProperties(string.Empty);
            this.SetReferencePropertyValues(dynamicEntity);
            // More than one attribute is required because the built entity always carries the
            // primary key. A key-only record has nothing to update.
            if (dynamicEntity.Attributes.Count > 1)
            {
                OrganizationRequest request = new OrganizationRequest();
                request.RequestName = "Update";
                request["Target"] = dynamicEntity;

                // 2013 Only property, but setting for both for now, because if we support 2011, it won't break anything
                if (detectDuplicate)
                    request["SuppressDuplicateDetection"] = false;

                // Update returns no id, so the response field name is left empty.
                action = new ExecuteMultipleAction(request, "");
                action.Entity = entity;
                action.Action = "Update";
                action.Id = primaryKey;
            }


            // Child requests such as SetState or Assign run after the main update in the same
            // batch, ordered as listed in customUpdateEntities.
            foreach (string item in customUpdateEntities)
            {
                OrganizationRequest r = this.GetCustomUpdate(item, entity, primaryKey);
                if (r != null )
                {
                    if (action == null)
                    {
                        action = new ExecuteMultipleAction(r, "");
                        action.Entity = entity;
                        action.Action = "Update";
                        action.Id = primaryKey;
                    }
                    else
                    {
                        action.ChildRequests.Add(r);
                    }
                }
            }

            return action;
        }

        /// <summary>
        /// Gets the create action to execute for a multiple execute
        /// </summary>
        /// <param name="entity">The entity to create</param>
        /// <param name="detectDuplicate">Whether or not to detect duplicate records</param>
        /// <param name="primaryKeyToIgnore">The primary key of the entity that needs to be ignored</param>
        /// <returns>The OrganizationRequest to execute</returns>
        public ExecuteMultipleAction GetCreateActionForMultipleExecute(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            // Returns null when nothing remains to create after the ignored key is removed.
            // GetUpsertActionForMultipleExecute does not check for that null.
            ExecuteMultipleAction action = null;

            // Campaign and list member links are created with their own request types instead of a
            // plain Create.
            action = this.CheckAndGetCustomCreate(entity);
            if (action != null)
            {
                return action;
            }

            // primaryKeyToIgnore is removed from the built entity, so the server assigns the new
            // id.
            Entity dynamicEntity = (Entity)entity.CreateEntityWithProperties(primaryKeyToIgnore);
            SetReferencePropertyValues(dynamicEntity);
            if (dynamicEntity.Attributes.Count > 0)
            {
                OrganizationRequest createRequest = new OrganizationRequest();
                createRequest.RequestName = "Create";
                createRequest["Target"] = dynamicEntity;

                // 2013 Only property, but setting for both for now, because if we support 2011, it won't break anything
                if (detectDuplicate)
                    createRequest["SuppressDuplicateDetection"] = false;

                //Create a new action to execute and add it to the existing actions
                action = new ExecuteMultipleAction(createRequest, "id");
                action.Entity = entity;
                return action;
                
            }
            return null;
        }

        /// <summary>
        /// Executes an upsert for a collection of entities
        /// </summary>
        /// <param name="actions">The collection of ExecuteMultipleRequest objects to execute</param>
        /// <param name="detectDuplicateRecords">Whether or no to detect duplicate records</param>
        public void ExecuteMultipleUpsert(ref ExecuteMultipleCollection actions, bool detectDuplicateRecords)
        {
            // Runs every action as a create first. Failures that look like duplicates are then
            // retried as updates against the matched record.
            Guid primaryKey = Guid.Empty;
        
            try
            {
                // Creates run in one batch with ContinueOnError, so each failure is recorded on
                // its action and no exception is thrown.
                this.ExecuteMultipleCreate(ref actions);

                //Create another collection to house update requests because we cannot modify a collection while iterating through it.
                ExecuteMultipleCollection updateCollection = new ExecuteMultipleCollection();
                // This list is never read.
                List<int> refreshRequest = new List<int>();
                Dictionary<ExecuteMultipleAction, ExecuteMultipleAction> originalActions = new Dictionary<ExecuteMultipleAction, ExecuteMultipleAction>();

                //Iterate through existing requests looking for errors that we can potentially fix though an update
                foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> pair in actions.GetActions())
                {
                    ExecuteMultipleAction action = pair.Value;
                    if (String.IsNullOrEmpty(action.ErrorMessage))
                    {
                        continue;
                    }

                    //Comparing to the sql generic error because 2011 returns a generic and we cannot tell what the error actually was
                    if (action.ErrorMessage.ToLower().Contains("generic sql error")
                        || action.ErrorMessage.ToLower().Contains("duplicate"))
                    {
                        // Without duplicate detection, duplicate failures keep their create error.
                        if (detectDuplicateRecords)
                        {
                            OrganizationRequest request = (OrganizationRequest)action.Request;
                            IDynamicsEntity entity = action.Entity;
                            Entity foundMatch = this.FindMatchingRecord(entity);
                            if (null == foundMatch)
                            {
                                // One unmatched duplicate aborts the whole upsert, including
                                // updates already queued for other rows.
                                throw new Exception("The call to Upsert records failed and we could not locate duplicate records. Please check the error logs on the dynamics server to resolve this issue.");
                            }

                            //Get the primary key from the match
                            var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];

                            // The cast throws if the match lacks the primary key attribute.
                            primaryKey = (Guid)GetAttributeByName(foundMatch.Attributes, cache.PrimaryKey);

                            //Set the primary key on the update request
                            IDynamicsEntity updateEntity = entity.Clone();
                            if (!updateEntity.DoesPropertyExist(cache.PrimaryKey))
                            {
                                int index = updateEntity.AddEntityProperty(cache.PrimaryKey, (int)DynamicsConnection.EntityPropertiesEnum.UniqueidentifierEditor, string.Empty);
                                updateEntity.SetEntityPropertyValue(index, primaryKey);
                            }
                            else
                            {
                                updateEntity.SetEntityPropertyValue(cache.PrimaryKey, primaryKey);
                            }

                            //Add the update request to the collection
                            var updateAction = this.GetUpdateActionForMultipleExecute(updateEntity, detectDuplicateRecords);
                            updateAction.Id = primaryKey;
                            updateAction.Entity = updateEntity;
                            // The original action takes the matched id of the record it updates.
                            action.Id = primaryKey;
                            action.Action = "Update";
                            updateCollection.AddAction(updateAction);
                            originalActions[updateAction] = action;
                        }
                    }
                }

                //Pass the update requests to the execute multiple create - convoluted because of our one function doing it all.
                this.ExecuteMultipleCreate(ref updateCollection);

                //Need to update the errors in the original collection with those of the update collection
                foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> pair in updateCollection.GetActions())
                {
                    ExecuteMultipleAction updateAction = pair.Value;
                    // Each update result goes back to the row that queued it, even when two rows
                    // match the same existing record.
                    ExecuteMultipleAction origAction = originalActions[updateAction];
                    origAction.Entity = updateAction.Entity;
                    origAction.ErrorCode = updateAction.ErrorCode;
                    // Error code and message are overwritten, so a successful update clears the
                    // duplicate error from the create step.
                    origAction.ErrorMessage = updateAction.ErrorMessage;
                }
            }
            catch
            {
                // Rethrowing keeps the original stack; the catch only exists as a place to add
                // handling.
                throw;
            }
              
        }


        
        /// <summary>
        /// Executes a collection of requests that resolve to a create action
        /// </summary>
        /// <param name="actions">The collection of ExecuteMultipleRequest objects to execute</param>
        public void ExecuteMultipleCreate(ref ExecuteMultipleCollection actions)
        {
            // Sends all error-free actions, and their child requests, as one ExecuteMultiple call
            // and writes ids and faults back onto the actions.
            OrganizationRequestCollection orgRequestCollection = new OrganizationRequestCollection();
            //only select the actions that don't currently have an error.
            IEnumerable<System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction>> actionsToExecute = actions.GetActions().Where(x => x.Value.ErrorCode == 0);
            foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> action in actionsToExecute)
            {
                // Child requests go straight after their parent, so response indexes line up with
                // this flat list, not with the actions.
                orgRequestCollection.Add((OrganizationRequest)action.Value.Request);
                // If a entity requires child requests, add them as well.
                if (action.Value.ChildRequests.Count > 0)
                {
                    orgRequestCollection.AddRange(action.Value.ChildRequests.Cast<OrganizationRequest>());
                }
            }

            // ContinueOnError keeps one bad row from stopping the batch, and ReturnResponses is
            // needed to read back the new ids.
            ExecuteMultipleSettings executeMultipleSettings = new ExecuteMultipleSettings()
            {
                ContinueOnError = true,
                ReturnResponses = true
            };

            OrganizationRequest req = new OrganizationRequest() { RequestName = "ExecuteMultiple" };
            req["Settings"] = executeMultipleSettings;
            req["Requests"] = orgRequestCollection;
        
            // The server limits how many requests one ExecuteMultiple call may hold; this method
            // sends all actions in one call and does not split them.
            OrganizationResponseCollection orgResponseCollection = (OrganizationResponseCollection)(_service.Execute(req)["Responses"]);
            foreach (ExecuteMultipleResponseItem response in orgResponseCollection)
            {
                // RequestIndex is relative to orgRequestCollection, which includes child requests.
                OrganizationRequest currentRequest = orgRequestCollection[response.RequestIndex];
                if (null != currentRequest)
                {
                    // Requests are matched by reference. A child request is matched to the action
                    // that owns it, so its fault is kept on that action.
                    var current = actions.GetActions().FirstOrDefault(a => a.Value.Request == currentRequest
                        || a.Value.ChildRequests.Cast<OrganizationRequest>().Contains(currentRequest));
                    ExecuteMultipleAction action = current.Value;
                    if (action != null)
                    {
                        // Only the action's own request sets the id from FieldToReturn. For "id" on
                        // a Create, that is the new record's id.
                        if (action.Request == currentRequest && !string.IsNullOrEmpty(action.FieldToReturn)
                            && response.Response != null && response.Response.Results.Count > 0)
                        {
                            action.Id = new Guid(response.Response[action.FieldToReturn].ToString());
                        }
                        // The fault code and message are kept on the action, and an upsert reads
                        // this message to spot duplicates.
                        if (null != response.Fault)
                        {
                            action.ErrorCode = response.Fault.ErrorCode;
                            action.ErrorMessage = response.Fault.Message;
                        }
                    }
                }
            }
        }

        #region Create

        /// <summary>
        /// Push dynamics into Crm
        /// </summary>
        /// <param name="entity">The dynamics entity to push</param>
        /// <param name="detectDuplicate">True if the duplicate records should be detected, otherwise false.</param>
        /// <param name="primaryKeyToIgnore">The primary key of the entity that needs to be ignored</param>
        public Guid CreateRecordOnCrm(IDynamicsEntity entity, bool detectDuplicate, string primaryKeyToIgnore)
        {
            // Returns Guid.Empty when nothing is left to send after the ignored key is removed.
            Guid primaryKey = Guid.Empty;

            // create the record on the crm server
            Guid? customCreateId = this.CheckAndRunCustomCreate(entity);
            if (customCreateId != null)
            {
                return (Guid)customCreateId;
            }

            Entity dynamicEntity = (Entity)entity.CreateEntityWithProperties(primaryKeyToIgnore);
            SetReferencePropertyValues(dynamicEntity);
            if (dynamicEntity.Attributes.Count > 0)
            {
                OrganizationRequest createRequest = new OrganizationRequest();
                createRequest.RequestName = "Create";
                createRequest["Target"] = dynamicEntity;

                // 2013 Only property, but setting for both for now, because if we support 2011, it won't break anything
                if( detectDuplicate )
                    createRequest["SuppressDuplicateDetection"] = false;

                // The Create response's "id" is the server-assigned key.
                primaryKey = (Guid)_service.Execute(createRequest)["id"];

                // check if we need to update the status

                var updateStatusRequest = this.GetCustomUpdate("statecode", entity, primaryKey);
                if (null != updateStatusRequest)
                {
                    // This is a second request; if it fails the record already exists without the
                    // requested state.
                    _service.Execute(updateStatusRequest);
                }
            }

        
            return primaryKey;
        }

    

        /// <summary>
        /// Determine if the entity is for a custom create
        /// </summary>
        /// <param name="entity">The entity to check</param>
        /// <returns>True if the entity is for a custom create, otherwise false</returns>
        private ExecuteMultipleAction CheckAndGetCustomCreate(IDynamicsEntity entity)
        {
            // Returns null for any entity not in _customCreateEntities, so the caller falls back
            // to a plain Create.
            if (!_customCreateEntities.Contains(entity.Name))
            {
                return null;
            }

            switch (entity.Name)
            {
                case "campaignactivityitem":
                    return this.GetCreateCampaignActivityItem(entity);

                case "campaignitem":
                    return this.GetCreateCampaignItem(entity);

                case "listmember":
                    return this.GetCreateMemberList(entity);
            }
            return null;
        }

        /// <summary>
        /// Determine if the entity is for a custom create
        /// </summary>
        /// <param name="entity">The entity to check</param>
        /// <returns>True if the entity is for a custom create, otherwise false</returns>
        private Guid? CheckAndRunCustomCreate(IDynamicsEntity entity)
        {
            // Returns null for any entity not in _customCreateEntities; otherwise it runs the link
            // request and returns its id.
            if (!_customCreateEntities.Contains(entity.Name))
            {
                return null;
            }

            switch (entity.Name)
            {
                case "campaignactivityitem":
                    return this.CreateCampaignActivityItem(entity);

                case "campaignitem":
                    return this.CreateCampaignItem(entity);

                case "listmember":
                    return this.CreateMemberList(entity);
            }
            return null;
        }

        /// <summary>
        /// Create a campaign item
        /// </summary>
        /// <param name="entity">The dynamics entity to use to create a campaign item</param>
        /// <returns>Returns the unique identifier of the created item</returns>
        private Guid CreateCampaignActivityItem(IDynamicsEntity entity)
        {
            // Links an existing record to a campaign activity. All three properties are required
            // and throw when missing.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddItemCampaignActivity";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityid"));
            }
            // Ids are read through their string form, so both Guid and string values work; a
            // malformed string throws FormatException.
            request["CampaignActivityId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("itemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "itemid"));
            }
            request["ItemId"] = new Guid(propertyValue.ToString());

            // get the item type
            propertyValue = entity.GetEntityPropertyValue("itemobjecttypecode");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "itemobjecttypecode"));
            }
            // The item type may be given as a logical name, used as is, or as a numeric type code
            // mapped to a logical name.
            string itemObjectEntity = propertyValue.ToString();
            int itemObjectTypeCode = -1;

            // check if the type is an entity code
            if (int.TryParse(itemObjectEntity, out itemObjectTypeCode))
            {
                // get the entity from the type id
                itemObjectEntity = _connection.GetEntityFromTypeCode(itemObjectTypeCode);
            }

            request["EntityName"] = itemObjectEntity;


            // Uses the same organization client as _service.
            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            OrganizationResponse response = service.Execute(request);

            
            // return the id from the response
            return (Guid)response["CampaignActivityItemId"];
        }


        /// <summary>
        /// Retrieves the create method that will be called for a campaign item
        /// </summary>
        /// <param name="entity">The entity to create</param>
        /// <returns>Returns the OrganizationRequest instance for the campaign item</returns>
        private ExecuteMultipleAction GetCreateCampaignActivityItem(IDynamicsEntity entity)
        {
            // Batch form of CreateCampaignActivityItem; it builds the same request and checks
            // without executing it.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddItemCampaignActivity";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityid"));
            }
            request["CampaignActivityId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("itemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "itemid"));
            }
            request["ItemId"] = new Guid(propertyValue.ToString());

            // get the item type
            propertyValue = entity.GetEntityPropertyValue("itemobjecttypecode");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "itemobjecttypecode"));
            }
            string itemObjectEntity = propertyValue.ToString();
            int itemObjectTypeCode = -1;

            // check if the type is an entity code
            if (int.TryParse(itemObjectEntity, out itemObjectTypeCode))
            {
                // get the entity from the type id
                itemObjectEntity = _connection.GetEntityFromTypeCode(itemObjectTypeCode);
            }

            request["EntityName"] = itemObjectEntity;

            // The batch reads the new id from the CampaignActivityItemId response field.
            return new ExecuteMultipleAction(request, "CampaignActivityItemId")
            {
                Entity = entity
            };
        }
        /// <summary>
        /// Create a campaign item
        /// </summary>
        /// <param name="entity">The dynamics entity to use to create a campaign item</param>
        /// <returns>Returns the unique identifier of the created item</returns>
        private Guid CreateCampaignItem(IDynamicsEntity entity)
        {
            // Links an existing record to a campaign. It reads entityid and entitytype, not the
            // itemid names used for activity items.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddItemCampaign";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignid"));
            }
            request["CampaignId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("entityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entityid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            // get the item type
            propertyValue = entity.GetEntityPropertyValue("entitytype");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entitytype"));
            }
            // A numeric value is treated as a type code; any other value is sent as the logical
            // name.
            string itemObjectEntity = propertyValue.ToString();
            int itemObjectTypeCode = -1;

            // check if the type is an entity code
            if (int.TryParse(itemObjectEntity, out itemObjectTypeCode))
            {
                // get the entity from the type id
                itemObjectEntity = _connection.GetEntityFromTypeCode(itemObjectTypeCode);
            }

            request["EntityName"] = itemObjectEntity;


            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            OrganizationResponse response = service.Execute(request);

            // return the id from the response
            return (Guid)response["CampaignItemId"];
        }

        /// <summary>
        /// Retrieves the create method that will be called for a campaign activity item
        /// </summary>
        /// <param name="entity">The entity to create</param>
        /// <returns>Returns the OrganizationRequest instance for the campaign activity item</returns>
        private ExecuteMultipleAction GetCreateCampaignItem(IDynamicsEntity entity)
        {
            // Batch form of CreateCampaignItem; the checks match and nothing runs here.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddItemCampaign";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignid"));
            }
            request["CampaignId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("entityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entityid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            // get the item type
            propertyValue = entity.GetEntityPropertyValue("entitytype");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entitytype"));
            }
            string itemObjectEntity = propertyValue.ToString();
            int itemObjectTypeCode = -1;

            // check if the type is an entity code
            if (int.TryParse(itemObjectEntity, out itemObjectTypeCode))
            {
                // get the entity from the type id
                itemObjectEntity = _connection.GetEntityFromTypeCode(itemObjectTypeCode);
            }

            request["EntityName"] = itemObjectEntity;

            // The batch reads the new id from the CampaignItemId response field.
            return new ExecuteMultipleAction(request, "CampaignItemId")
            {
                Entity = entity
            };
        }

        /// <summary>
        /// Create a member list
        /// </summary>
        /// <param name="entity">The dynamics entity to use to create a member list</param>
        /// <returns>Returns the unique identifier of the created item</returns>
        private Guid CreateMemberList(IDynamicsEntity entity)
        {
            // Adds an existing record to a marketing list; both the list id and the member's
            // entity id are required.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddMemberList";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("listid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listid"));
            }
            request["ListId"] = new Guid(propertyValue.ToString());

            // get the entity id
            propertyValue = entity.GetEntityPropertyValue("entityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entityid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());


            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            OrganizationResponse response = service.Execute(request);

            // return the id from the response
            return (Guid)response["Id"];
        }

        /// <summary>
        /// Batch form of CreateMemberList; the new id is read from the Id response field.
        /// </summary>
        private ExecuteMultipleAction GetCreateMemberList(IDynamicsEntity entity)
        {
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "AddMemberList";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("listid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listid"));
            }
            request["ListId"] = new Guid(propertyValue.ToString());

            // get the entity id
            propertyValue = entity.GetEntityPropertyValue("entityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "entityid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            return new ExecuteMultipleAction(request, "Id")
            {
                Entity = entity
            };
        }
        #endregion

        #region Delete

        /// <summary>
        /// Retrieves the delete method that will be called for a multiple execute
        /// </summary>
        /// <param name="entity">The entity to delete</param>
        /// <returns>Returns the OrganizationRequest instance to execute</returns>
        public ExecuteMultipleAction GetDeleteActionForMultipleExecute(IDynamicsEntity entity)
        {
            // Link entities are removed with their own request; all other entities use a plain
            // Delete by primary key.
            var action = this.GetCustomDeleteAction(entity);
            if (null == action)
            {
                var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];
                object propertyValue = entity.GetEntityPropertyValue(cache.PrimaryKey);
                if (null == propertyValue)
                {
                    throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, cache.PrimaryKey));
                }

                OrganizationRequest request = new OrganizationRequest();
                request.RequestName = "Delete";
                EntityReference reference = new EntityReference();
                reference.LogicalName = entity.Name;
                // Throws FormatException if the key value is not a valid Guid string.
                reference.Id = new Guid(propertyValue.ToString());
                request["Target"] = reference;
                // Delete returns no id, so the response field name is left empty.
                action = new ExecuteMultipleAction(request, "");
                action.Entity = entity;
            }

            return action;
        }

        /// <summary>
        /// Delete a record on CRM
        /// </summary>
        /// <param name="entity">Delete the contents of this entity</param>
        public void DeleteRecordOnCrm(IDynamicsEntity entity)
        {
            // check if any special handling is required
            if (!this.CheckAndRunCustomDelete(entity))
            {
                var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];
                object propertyValue = entity.GetEntityPropertyValue(cache.PrimaryKey);
                if (null == propertyValue)
                {
                    throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, cache.PrimaryKey));
                }
                OrganizationRequest request = new OrganizationRequest();
                request.RequestName = "Delete";
                EntityReference reference = new EntityReference();
                reference.LogicalName = entity.Name;
                reference.Id = new Guid(propertyValue.ToString());
                request["Target"] = reference;

                // delete the record
                _service.Execute(request);
            }
        }


        /// <summary>
        /// Determine if the delete action needs to be run through with custom logic
        /// </summary>
        /// <param name="entity">The entity to check</param>
        /// <returns>Returns true if the delete action needs to be run through with custom logic, otherwise false</returns>
        private bool CheckAndRunCustomDelete(IDynamicsEntity entity)
        {
            // This list duplicates _customCreateEntities; the three must stay in step with the
            // switch below.
            string[] deleteEntities = new string[] { "campaignactivityitem", "campaignitem", "listmember" };
            if (!deleteEntities.Contains(entity.Name))
            {
                return false;
            }

            switch (entity.Name)
            {
                case "campaignactivityitem":
                    this.DeleteCampaignActivityItem(entity);
                    return true;

                case "campaignitem":
                    this.DeleteCampaignItem(entity);
                    return true;

                case "listmember":
                    this.DeleteMemberList(entity);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Retrieves the method to be called for a custom delete request to execute
        /// </summary>
        /// <param name="entity">The entity to delete</param>
        /// <returns>Returns the OrganizationRequest instance to execute</returns>
        private ExecuteMultipleAction GetCustomDeleteAction(IDynamicsEntity entity)
        {
            // Same entity list as CheckAndRunCustomDelete; the sync and batch paths must agree.
            string[] deleteEntities = new string[] { "campaignactivityitem", "campaignitem", "listmember" };
            if (!deleteEntities.Contains(entity.Name))
            {
                return null;
            }

            switch (entity.Name)
            {
                case "campaignactivityitem":
                    return this.GetDeleteCampaignActivityItem(entity);

                case "campaignitem":
                    return this.GetDeleteCampaignItem(entity);

                case "listmember":
                    return this.GetDeleteMemberList(entity);
            }
            return null;
        }

        /// <summary>
        /// Delete a campaign activity item
        /// </summary>
        /// <param name="entity">The dynamics entity to delete</param>
        private void DeleteCampaignActivityItem(IDynamicsEntity entity)
        {
            // Takes the item's id from campaignactivityitemid, which is the key that was stored at
            // create time.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveItemCampaignActivity";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityid"));
            }
            request["CampaignActivityId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityitemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityitemid"));
            }
            request["ItemId"] = new Guid(propertyValue.ToString());

            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            // The response is not used; a failure surfaces as an exception from Execute.
            service.Execute(request);
        }

        /// <summary>
        /// Retrieves the delete method that will be called for a campaignactivityitem
        /// </summary>
        /// <param name="entity">The entity to delete</param>
        /// <returns>Returns the OrganizationRequest instance to execute</returns>
        private ExecuteMultipleAction GetDeleteCampaignActivityItem(IDynamicsEntity entity)
        {
            // Batch form of DeleteCampaignActivityItem, with the same required properties.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveItemCampaignActivity";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityid"));
            }
            request["CampaignActivityId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("campaignactivityitemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignactivityitemid"));
            }
            request["ItemId"] = new Guid(propertyValue.ToString());

            return new ExecuteMultipleAction(request, "")
            {
                Entity = entity
            };
        }

        /// <summary>
        /// Reitrieves the delete method that will be called for a campaignitem
        /// </summary>
        /// <param name="entity">The entity to delete</param>
        /// <returns>Returns the OrganizationRequest instance to execute</returns>
        private ExecuteMultipleAction GetDeleteCampaignItem(IDynamicsEntity entity)
        {
            // The item is identified by campaignitemid, sent under the parameter name EntityId.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveItemCampaign";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignid"));
            }
            request["CampaignId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("campaignitemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignitemid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            return new ExecuteMultipleAction(request, "")
            {
                Entity = entity
            };
        }

        /// <summary>
        /// Delete a campaign item
        /// </summary>
        /// <param name="entity">The dynamics entity to delete</param>
        private void DeleteCampaignItem(IDynamicsEntity entity)
        {
            // Same request as GetDeleteCampaignItem, run immediately.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveItemCampaign";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("campaignid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignid"));
            }
            request["CampaignId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("campaignitemid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "campaignitemid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            service.Execute(request);

        }


        /// <summary>
        /// Retrives the delete method that will be called for a memberlist
        /// </summary>
        /// <param name="entity">The entity to delete</param>
        /// <returns>Returns the OrganizationRequest instance to execute</returns>
        private ExecuteMultipleAction GetDeleteMemberList(IDynamicsEntity entity)
        {
            // The member is identified by listmemberid, sent under the parameter name EntityId.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveMemberList";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("listid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listid"));
            }
            request["ListId"] = new Guid(propertyValue.ToString());

            // get the item id
            propertyValue = entity.GetEntityPropertyValue("listmemberid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listmemberid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            return new ExecuteMultipleAction(request,"")
            {
                Entity = entity
            };

        }
        /// <summary>
        ///  Delete a member list
        /// </summary>
        /// <param name="entity">The dynamics entity to delete</param>
        private void DeleteMemberList(IDynamicsEntity entity)
        {
            // Same request as GetDeleteMemberList, run immediately.
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RemoveMemberList";

            object propertyValue = null;

            // get the id
            propertyValue = entity.GetEntityPropertyValue("listid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listid"));
            }
            request["ListId"] = new Guid(propertyValue.ToString());

            // get the entity id
            propertyValue = entity.GetEntityPropertyValue("listmemberid");
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, "listmemberid"));
            }
            request["EntityId"] = new Guid(propertyValue.ToString());

            OrganizationService service = (OrganizationService)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService);
            OrganizationResponse response = service.Execute(request);
        }


        #endregion

        /// <summary>
        /// Execute a fetch request on the server
        /// </summary>
        /// <param name="fetchXml">The fetch xml document</param>
        /// <param name="requestedAttributes">The requested attributes</param>
        /// <returns></returns>
        public string ExecuteFetch(string fetchXml, IDynamicsAttribute[] requestedAttributes)
        {
            // create the fetch expression
            FetchExpression fetch = new FetchExpression();
            // The fetch XML is passed through as written; paging and columns come from the
            // caller's query.
            fetch.Query = fetchXml;
            // create the request
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RetrieveMultiple";
            request["Query"] = fetch;


            // execute the request
            OrganizationResponse response = _service.Execute(request);

            if (null != response)
            {
                // An empty string means no usable results, either because the response had no
                // EntityCollection or because no result produced XML.
                return this.BuildEntityResultSetXml(response, requestedAttributes);
            }
            return string.Empty;
        }


        /// <summary>
        /// Defaults are page 1 and 5000 rows. A null dataToken asks for a full first read, and the
        /// returned data-token is passed back to get later changes.
        /// </summary>
        public string ExecuteChangeTrackingRequest(string objectName, string[] columns, int pageNumber = 1, int batchSize = 5000, string dataToken = null)
        {
            OrganizationRequest request = new OrganizationRequest() { RequestName = "RetrieveEntityChanges", ["EntityName"] = objectName };

            var cs = new ColumnSet()
            {
                Columns = columns
            };

            request["Columns"] = cs;

            request["PageInfo"] = new PagingInfo()
            {
                Count = batchSize,
                PageNumber = pageNumber
            };

            // A null token is sent as a null parameter value.
            request["DataVersion"] = dataToken;

            OrganizationResponse response = _service.Execute(request);
            if (null != response)
            {
                return this.BuildChangeTrackingRequestResponse(response);
            }
            return string.Empty;
        }


        private string BuildChangeTrackingRequestResponse(OrganizationResponse organizationResponse)
        {
            // Returns an empty string when the response has no change collection.
            var changes = organizationResponse["EntityChanges"] as BusinessEntityChanges;

            if (null == changes)
            {
                return string.Empty;
            }

            // The paging cookie is XML-escaped because it contains markup. morerecords is written
            // as 1 or 0.
            string resultSetHeader = string.Format("<resultset morerecords=\"{0}\" paging-cookie=\"{1}\" data-token=\"{2}\">",
                Convert.ToInt32(changes.MoreRecords),
                System.Security.SecurityElement.Escape(changes.PagingCookie),
                changes.DataToken);

            StringBuilder resultSetXml = new StringBuilder();

            // One result element is written per change, in server order.
            changes.Changes.ToList().ForEach(entity => resultSetXml.Append(this.BuildChangesResultXml(entity)));

            // Unlike the fetch result set, the header is written even when there are no changes.
            resultSetXml
            .Insert(0, resultSetHeader)
            .Append("</resultset>");

           return resultSetXml.ToString();
        }

        /// <summary>
        /// Build the XML for a single result
        /// </summary>
        /// <param name="change">The changed item</param>
        /// <returns>The XML for a single result</returns>
        private string BuildChangesResultXml(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.IChangedItem change)
        {
            // Note that the exception names "entity" while the parameter is called change.
            if (null == change)
            {
                throw new ArgumentNullException("entity");
            }

            StringBuilder resultXml = new StringBuilder();
            Entity entity = null;
            if (change.Type == ChangeType.NewOrUpdated)
            {
                // Adds changetype and entityid to the server's own entity, so that returned object
                // is changed in place.
                entity = (change as NewOrUpdatedItem).NewOrUpdatedEntity;
                entity.Attributes.Add(new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object>("changetype", ChangeType.NewOrUpdated));
                entity.Attributes.Add(new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object>("entityid", entity.Id));
            }          
            else
            {
                var removedOrDeleted = change as RemovedOrDeletedItem;
                // A removed record has only a reference, so a stub entity carries just its change
                // type and id.
                entity = new Entity();
                entity.Attributes = new AttributeCollection();
                entity.Attributes.Add(new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object>("changetype", ChangeType.RemoveOrDeleted));
                entity.Attributes.Add(new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object>("entityid", removedOrDeleted.RemovedItem.Id));
            }

            // Every attribute, including the two added above, goes through the same type checks as
            // query results.
            entity.Attributes.ForEach(entityAttribute => resultXml.Append(this.BuildAttributeXml(entityAttribute)));

            if (!string.IsNullOrEmpty(resultXml.ToString().Trim()))
            {
                return resultXml
                    .Insert(0, "<result>")
                    .Append("</result>")
                    .ToString();
            }

            return string.Empty;
        }

        /// <summary>
        /// Build the XML containing the entity result set
        /// </summary>
        /// <param name="organizationResponse">The result</param>
        /// <param name="requestedAttributes">The requested attributes</param>
        /// <returns>The XML containing the entity result set</returns>
        private string BuildEntityResultSetXml(OrganizationResponse organizationResponse, IDynamicsAttribute[] requestedAttributes)
        {
            // Turns a RetrieveMultiple response into resultset XML, with one result element per
            // record.
            if (null == organizationResponse)
            {
                throw new ArgumentNullException("organizationResponse");
            }
            if (null == requestedAttributes)
            {
                throw new ArgumentNullException("requestedAttributes");
            }

            EntityCollection entityResults = (organizationResponse["EntityCollection"] as EntityCollection);
            if (null == entityResults)
            {
                return string.Empty;
            }

            // The paging cookie is escaped so it can sit inside an attribute. morerecords is
            // written as 1 or 0.
            string resultSetHeader = string.Format("<resultset morerecords=\"{0}\" paging-cookie=\"{1}\">",
                Convert.ToInt32(entityResults.MoreRecords),
                System.Security.SecurityElement.Escape(entityResults.PagingCookie));

            StringBuilder resultSetXml = new StringBuilder();
            var resultItems = entityResults.Entities.ToList();
            
            resultItems.ForEach(entity => resultSetXml.Append(this.BuildEntityResultXml(entity, requestedAttributes)));

            // With no rows the result is empty, with no resultset element at all, which differs
            // from the change-tracking output.
            if (string.IsNullOrEmpty(resultSetXml.ToString().Trim()))
            {
                return string.Empty;
            }

            resultSetXml
                .Insert(0, resultSetHeader)
                .Append("</resultset>");
            
            // Party list data is attached afterwards, handled by the connection; 10 is passed
            // through to it.
            return _connection.AttachPartyList(
	                 resultSetXml.ToString(),
	                 requestedAttributes,
	                 10);
        }

        /// <summary>
        /// Build the XML for a single result
        /// </summary>
        /// <param name="entity">The entity result</param>
        /// <param name="requestedAttributes">The requested attributes</param>
        /// <returns>The XML for a single result</returns>
        private string BuildEntityResultXml(Entity entity, IEnumerable<IDynamicsAttribute> requestedAttributes)
        {
            // Writes every returned attribute, then an extra element for each requested attribute
            // that derives from another one through AttributeOf.
            if (null == entity)
            {
                throw new ArgumentNullException("entity");
            }
            if (null == requestedAttributes)
            {
                throw new ArgumentNullException("requestedAttributes");
            }

            StringBuilder resultXml = new StringBuilder();
            entity.Attributes.ForEach(entityAttribute => resultXml.Append(this.BuildAttributeXml(entityAttribute)));
            requestedAttributes.ToList().ForEach(requestedAttribute =>
                {

                    var attributeMetadata =
                        requestedAttribute.AttributeMetadata as
                        AttributeMetadata;
                    // Requested attributes without this metadata type add nothing.
                    if (attributeMetadata == null)
                    {
                        return;
                    }

                    var metadata = requestedAttribute.AttributeMetadata as StringAttributeMetadata;
                    // Yomi (phonetic) attributes are skipped so they do not repeat their source
                    // field.
                    if (metadata != null && !string.IsNullOrEmpty(metadata.YomiOf))
                    {
                        return;
                    }

                    // Only requested attributes whose source attribute is present in the row get a
                    // derived element.
                    var attribute =
                        entity.Attributes.FirstOrDefault(
                            atttribute =>
                            atttribute.Key == attributeMetadata.AttributeOf);
                    if (attribute == null)
                    {
                        return;
                    }
                    var formatted =
                        entity.FormattedValues.FirstOrDefault(
                            formattedAttribute =>
                            formattedAttribute.Key == attributeMetadata.AttributeOf);
                    // When a formatted value exists, such as an option label, it replaces the raw
                    // value. This changes the shared attribute pair, which was already written
                    // above.
                    if (formatted != null && formatted.Value != null)
                    {
                        attribute.Key = formatted.Key;
                        attribute.Value = formatted.Value;
                        
                    }

                    // The requested attribute's own name becomes the element name, so a derived
                    // field appears beside its source.
                    resultXml.Append(this.BuildAttributeXml(attribute, requestedAttribute.Name));



                });
                


            if (!string.IsNullOrEmpty(resultXml.ToString().Trim()))
            {
                return resultXml
                    .Insert(0, "<result>")
                    .Append("</result>")
                    .ToString();
            }

            return string.Empty;
        }
        
        /// <summary>
        /// Builds the xml of the attribute for the relationship's resultant xml node
        /// </summary>
        /// <param name="attribute">The key value attribute pair</param>
        /// <returns>returns the xml of the attribute used in the relationship's resultant xml node</returns>
        private string BuildAttributeXml(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object> attribute)
        {

            // A null Value throws on ToString before any type check runs.
            if (null == attribute)
            {
                throw new ArgumentNullException("attribute");
            }

            DateTime date;
            // Only text matching the current culture's "G" format is seen as a date. Such values
            // are written as ISO 8601 with the offset, for example 2020-01-31T13:05:00+01:00.
            if (DateTime.TryParseExact(attribute.Value.ToString(),"G", System.Globalization.CultureInfo.CurrentCulture, DateTimeStyles.None, out date))
            {
                // date detected
                return string.Format("<{0}>{1}</{0}>", attribute.Key, date.ToString("yyyy-MM-ddTHH:mm:sszzz"));
            }

            Guid id;
            // Guids are wrapped in braces, so a Guid value is written with braces around it.
            if (TryParseGuid(attribute.Value.ToString(), out id))
            {
                return string.Format("<{0}>{{{1}}}</{0}>", attribute.Key, attribute.Value);
            }

            var optionSetValue = attribute.Value as OptionSetValue;
            if (null != optionSetValue)
            {
                // option set detected
                return string.Format("<{0}>{1}</{0}>", attribute.Key, optionSetValue.Value);
            }

            var money = attribute.Value as Money;
            if (null != money)
            {
                // money detected
                return string.Format("<{0}>{1}</{0}>", attribute.Key, money.Value);
            }

            var entityRef = attribute.Value as EntityReference;
            if (null != entityRef)
            {
                // entity reference detected
                return string.Format("<{0} name=\"{1}\" type=\"{2}\">{{{3}}}</{0}>", attribute.Key, SecurityElement.Escape(entityRef.Name), this.GetTypeCodeFromEntity(entityRef.LogicalName), entityRef.Id);
            }

            // Element names are used without escaping; only the text content is escaped.
            return string.Format("<{0}>{1}</{0}>", attribute.Key, SecurityElement.Escape(attribute.Value.ToString()));
        }

        /// <summary>
        /// Treats anything the Guid constructor rejects as not a Guid, including strings of any
        /// other layout.
        /// </summary>
        private static bool TryParseGuid(string value, out Guid guid)
        {
            try
            {
                guid = new Guid(value);
                return true;
            }
            catch 
            {
                guid = new Guid();
                return false;
            }
           
        }

        /// <summary>
        /// Builds the xml of the attribute for the relationship's resultant xml node
        /// </summary>
        /// <param name="attribute">The key value attribute pair</param>
        /// <param name="attributeName">The mapped dynamic's crm attribute name</param>
        /// <returns>returns the xml of the attribute used in the relationship's resultant xml node</returns>
        private string BuildAttributeXml(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.KeyValuePair<string, object> attribute, string attributeName)
        {
            DateTime date;
            // Unlike the other overload, any string DateTime.TryParse accepts becomes a date, so
            // numbers or short text can be read as dates in some cultures.
            if (DateTime.TryParse(attribute.Value.ToString(), out date))
            {
                // date detected
                return string.Format("<{0}>{1}</{0}>", attributeName, date.ToString("yyyy-MM-ddTHH:mm:sszzz"));
            }

            Guid id;
            if (TryParseGuid(attribute.Value.ToString(), out id))
            {
                return string.Format("<{0}>{{{1}}}</{0}>", attributeName, attribute.Value);
            }

            var entityRef = attribute.Value as EntityReference;
            if (null != entityRef)
            {
                // entity reference detected
                if (string.Format("{0}type", attribute.Key) == attributeName)
                {
                    return string.Format("<{0}>{1}</{0}>", attributeName, this.GetTypeCodeFromEntity(entityRef.LogicalName));
                }
                else
                {
                    return string.Format("<{0}>{1}</{0}>", attributeName, SecurityElement.Escape(entityRef.Name));
                }
            }

            var optionSetValue = attribute.Value as OptionSetValue;
            if (null != optionSetValue)
            {
                // option set detected
                return string.Format("<{0}>{1}</{0}>", attributeName, optionSetValue.Value);
            }

            var money = attribute.Value as Money;
            if (null != money)
            {
                // money detected
                return string.Format("<{0}>{1}</{0}>", attributeName, money.Value);
            }

            return string.Format("<{0}>{1}</{0}>", attributeName, SecurityElement.Escape(attribute.Value.ToString()));

        }


        /// <summary>
        /// Get all of the entities and their type codes
        /// </summary>
        /// <returns>Returns a dictionary of entities and their type codes</returns>
        internal Dictionary<int, string> CreateEntityTypeDictionary()
        {
            // Builds the type-code-to-name map from cached metadata each time it is called; a
            // repeated code keeps the last name.
            Dictionary<int, string> dictionary = new Dictionary<int, string>();

            foreach (var item in _connection.GetOrCreateEntityDictionary().Values)
            {
                EntityMetadata e = (EntityMetadata)item.Metadata;
                // The cast throws if an entity has no ObjectTypeCode value.
                dictionary[e.ObjectTypeCode.Value] = item.Name;
            }

            return dictionary;
        }

        /// <summary>
        /// Lookup the type code based on a given entity
        /// </summary>
        /// <param name="entity">The entity to retrieve the type code from</param>
        /// <returns>Returns the type code that maps to the entity</returns>
        internal int GetTypeCodeFromEntity(string entity)
        {
            // Rebuilds the whole map on each call, which happens once per reference attribute
            // while writing results.
            return this.CreateEntityTypeDictionary().GetKeyForValue(entity);
        }

        /// <summary>
        /// Get the list of entity attribute codes
        /// </summary>
        /// <param name="entity">The dynamic entity to look up</param>
        /// <param name="attribute">The attribute to select</param>
        /// <returns>Returns a dictionary of the attribute codes from an entity</returns>
        public Dictionary<string, int> GetEntityAttributeCode(string entity, string attribute)
        {
            // prepare the dictionary
            Dictionary<string,int> codes = new Dictionary<string,int>();
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RetrieveAttribute";
            // An empty MetadataId makes the server find the attribute by entity and logical name
            // instead.
            request["MetadataId"] = new Guid();
            request["RetrieveAsIfPublished"] = false;
            request["EntityLogicalName"] = entity;
            request["LogicalName"] = attribute;
            // execute the request

            OrganizationResponse orgResponse = _service.Execute(request);
            AttributeMetadata data = (AttributeMetadata)orgResponse["AttributeMetadata"];
            OptionMetadata[] values = null;
            // check the attribute type
            if (data.GetType().FullName.Contains("PicklistAttributeMetadata"))
            {
                values = ((PicklistAttributeMetadata)data).OptionSet.Options.ToArray();
            }
            else if (data.GetType().FullName.Contains("StatusAttributeMetadata"))
            {
                values = ((StatusAttributeMetadata)data).OptionSet.Options.ToArray();
            }
            else if (data.GetType().FullName.Contains("StateAttributeMetadata"))
            {
                values = ((StateAttributeMetadata)data).OptionSet.Options.ToArray();
            }

            if (values != null)
            {
                // loop the values
                foreach (OptionMetadata value in values)
                {
                    // add the value to the dictionary
                    codes[value.Label.LocalizedLabels[0].Label] = value.Value.Value;
                }
            }

            // return dictionary
            return codes;
        }

        /// <summary>
        /// Get a list of entity attributes
        /// </summary>
        /// <param name="entity">The entity to return</param>
        /// <returns>Returns a list of entity attributes that exist in the server</returns>
        public ArrayList GetEntityAttributes(string entity)
        {
            // prepare the list
            ArrayList attributeList = new ArrayList();
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RetrieveEntity";
            request["RetrieveAsIfPublished"] = false;
            // An empty MetadataId makes the server look the entity up by LogicalName.
            request["MetadataId"] = new Guid();
            request["LogicalName"] = entity;
            request["EntityFilters"] = EntityFilters.Attributes;

            var response = _service.Execute(request);
            EntityMetadata metadata = (EntityMetadata)response["EntityMetadata"];
            foreach (AttributeMetadata attr in metadata.Attributes)
            {
                attributeList.Add(new DynamicsAttribute2011(attr));
            }

            // return list
            return attributeList;
        }

        /// <summary>
        /// Get the entity primary key
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public string GetEntityPrimaryKey(string entity)
        {
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "RetrieveEntity";
            request["EntityFilters"] = EntityFilters.Entity;
            request["LogicalName"] = entity;
            // Unlike the other metadata calls, this one reads the unpublished version of the
            // metadata.
            request["RetrieveAsIfPublished"] = true;
            request["MetadataId"] = new Guid();
            OrganizationResponse response = _service.Execute(request);
            if (null != response && response.Results.Count > 0)
            {
                // Assumes the first result is the metadata. Returns null only when the response is
                // empty.
                GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata metadata = (GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata)response.Results[0].Value;
                return metadata.PrimaryIdAttribute;
            }

            // return primary key
            return null;
        }

        /// <summary>
        /// Get a list of entities with a given privilege
        /// </summary>
        /// <param name="privilege">The desired privilege integer value (1,2,4,8,16,32)</param>
        /// <returns>Returns a list of entities with a given privilege</returns>
        public ArrayList GetEntityList(int privilege)
        {
            // create list to hold entities
            ArrayList entityList = new ArrayList();

            // create a cache of the Entitys
            var cacheDict = _connection.GetOrCreateEntityDictionary();

            // map privileges to enumeration
            PrivilegeType privs = (PrivilegeType)privilege;

            // iterate through the results
            foreach (var item in cacheDict.Values)
            {
                // get cached entity
                EntityMetadata data = (GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata)item.Metadata;
                // Privilege None returns every cached entity.
                if (privs != PrivilegeType.None)
                {
                    // An entity is skipped only when all four tests fail. Being custom,
                    // importable, having the privilege, or being force-included each keeps it.
                    if ((data.IsCustomEntity == null || data.IsCustomEntity.Value != true)
                        && data.IsImportable.Value != true
                        && DoesPrivilegeExist(data.Privileges, privs) != true
                        && !_connection.ShouldIncludeEntity(item.Name))
                    {
                        continue;
                    }
                }

                // add to entity list
                entityList.Add(item.Name);
            }

            // return the results
            return entityList;
        }

        /// <summary>
        /// Get an dictionary of all entity types within CRM Dynamics
        /// </summary>
        /// <returns></returns>
        internal Dictionary<int, string> GetEntityTypeCode()
        {
            // Same map as CreateEntityTypeDictionary, built the same way.
            Dictionary<int, string> typeCodes = new Dictionary<int, string>();

            foreach (var item in _connection.GetOrCreateEntityDictionary().Values)
            {
                EntityMetadata metaData = (EntityMetadata)item.Metadata;
                typeCodes[metaData.ObjectTypeCode.Value] = item.Name;
            }

            // return the type codes
            return typeCodes;
        }

        /// <summary>
        /// Retrieves a string array of organizations
        /// </summary>
        /// <returns>A string array of organizations</returns>
        public string[] GetOrganizations()
        {
            // prepare the list
            ArrayList orgList = new ArrayList();

            // load the data
            foreach (OrganizationDetail detail in _organizations)
            {
                // Throws if Connect has not run, because _organizations is then null.
                orgList.Add(detail.FriendlyName);
            }

            // return the array list
            return (string[])orgList.ToArray(typeof(string));
        }

        /// <summary>
        /// Retrieves a service instance for a certain service type
        /// </summary>
        /// <param name="service">The service type</param>
        /// <returns>A service instance for the given service type</returns>
        public object GetService(DynamicsConnection.ServiceTypeEnum service)
        {
            // Returns the live client instance, or null if it is not connected; callers must not
            // dispose it.
            switch (service)
            {
                case DynamicsConnection.ServiceTypeEnum.CrmService:
                    return _service;
                case DynamicsConnection.ServiceTypeEnum.DiscoveryService:
                    return _disco;
                default:
                    throw new Exception("Unhandled service type.");
            }
        }


        /// <summary>
        /// Push dynamics into Crm
        /// </summary>
        /// <param name="entity">The dynamics entity to push</param>
        /// <param name="detectDuplicate">True if the duplicate records should be detected, otherwise false.</param>
        public Guid UpdateRecordOnCrm(IDynamicsEntity entity, bool detectDuplicate)
        {
            // update record on CRM
            var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];
            // Updates need the primary key already set, and they never create a record.
            object propertyValue = entity.GetEntityPropertyValue(cache.PrimaryKey);
            if (null == propertyValue)
            {
                throw new Exception(string.Format(ERROR_PROPERTY_NOT_FOUND, cache.PrimaryKey));
            }
            Guid id = new Guid(propertyValue.ToString());
            Entity dynamicEntity = (Entity)entity.CreateEntityWithProperties(string.Empty);
            SetReferencePropertyValues(dynamicEntity);
            // More than one attribute is required because the built entity always includes the
            // key, so a key-only row sends no Update.
            if (dynamicEntity.Attributes.Count > 1)
            {
                OrganizationRequest updateRequest = new OrganizationRequest();
                updateRequest.RequestName = "Update";
                updateRequest["Target"] = dynamicEntity;

                // 2013 Only property, but setting for both for now, because if we support 2011, it won't break anything
                if (detectDuplicate)
                    updateRequest["SuppressDuplicateDetection"] = false;

                _service.Execute(updateRequest);
            }

          

            // Each side request runs separately after the main update. If one fails, the earlier
            // requests stay applied.
            foreach (string item in customUpdateEntities)
            {
                var res = this.GetCustomUpdate(item, entity, id);
                if (null != res)
                {
                    _service.Execute(res);
                }
            }

            // Returns the id it was given, since Update assigns none.
            return id;
        }

        /// <summary>
        /// Determine whether there is a special update method for this entity
        /// </summary>
        /// <param name="entity">The entity to check for a special update on</param>
        /// <returns>Returns the OrganizationRequest for the update</returns>
        private OrganizationRequest GetCustomUpdate(string entityToCheck, IDynamicsEntity entity, Guid id)
        {
            // Receives an attribute name, not an entity name. Names not listed here return null
            // and send nothing.
            switch (entityToCheck)
            {
                case "statecode":
                    return this.GetUpdateStatusCodeRequest(entity, id);

                case "ownerid":
                    return this.GetUpdateOwnerRequest(entity, id);


                case "parentsystemuserid":
                    return this.GetUpdateParentSystemuserRequest(entity, id);

                case "businessunitid":
                    return this.GetUpdateBusinessSystemuserRequest(entity, id);

                case "parentbusinessunitid":
                    return this.GetUpdateParentBusinessunitRequest(entity, id);
            }
            return null;
        }

        /// <summary>
        /// Retrieves an update method for a busines user
        /// </summary>
        /// <param name="entity">The entity to update</param>
        /// <param name="id">The id of the entity to update</param>
        /// <returns>Returns an organization request for the update</returns>
        private OrganizationRequest GetUpdateBusinessSystemuserRequest(IDynamicsEntity entity, Guid id)
        {
            // Only sent when businessunitid is set on the row. The user is also passed as
            // ReassignPrincipal, so the user's records stay with that user.
            object propertyValue = entity.GetEntityPropertyValue("businessunitid");
            if (null == propertyValue)
            {
                return null;
            }
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "SetBusinessSystemUser";
            request["UserId"] = id;
            request["BusinessId"] = new Guid(propertyValue.ToString());
            EntityReference reference = new EntityReference();
            reference.LogicalName = "systemuser";
            reference.Id = id;
            request["ReassignPrincipal"] = reference;
            return request;

        }

        /// <summary>
        /// Determine whether the opportunity needs a special update method
        /// </summary>
        /// <param name="id">The id of the entity being added or updated</param>
        /// <param name="state">The state of the entity</param>
        /// <param name="status">The status of the entity</param>
        /// <returns>Returns an OrganizationRequest for the opportunity</returns>
        private OrganizationRequest GetUpdateOpportunityRequest(Guid id, int state, int status)
        {
            // The state numbers map to open (0), won (1) and lost (2); any other state throws.
            OrganizationRequest request = new OrganizationRequest();
            Entity opportunityClose = new Entity();
            opportunityClose.LogicalName = "opportunity";
            opportunityClose.Id = id;
            request["OpportunityClose"] = opportunityClose;
            OptionSetValue value = new OptionSetValue();
            value.Value = status;
            request["Status"] = value;
            // The request name depends on the state, and all three share the same OpportunityClose
            // and Status parameters.
            switch (state)
            {
                // open
                case 0:
                    request.RequestName = "OpenOpportunity";
                    return request;

                // closed as won
                case 1:
                    request.RequestName = "WinOpportunity";
                    return request;

                // closed as lost
                case 2:
                    request.RequestName = "LoseOpportunity";
                    return request;
        
                default:
                    throw new Exception("Unhandled opportunity state.");
            }
        }

        /// <summary>
        /// Get a owner update request instance if appropriate
        /// </summary>
        /// <param name="entity">The dynamics entity to check</param>
        /// <returns>Returns an OrganizationRequest only if it is required for the dynamics entity</returns>
        private OrganizationRequest GetUpdateOwnerRequest(IDynamicsEntity entity, Guid id)
        {
            // get the id
            object objId = entity.GetEntityPropertyValue("ownerid");
            // Returns null when no owner is set, so ownership is left unchanged.
            if (null == objId)
            {
                return null;
            }

            // get the type
            object objType = entity.GetEntityPropertyValue("owneridtype");
            if (null == objType)
            {
                // A missing owner type defaults to a user.
                objType = 8; // 8 is the type code for a user entity
            }

            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "Assign";

            // set the assignee
            EntityReference assignee = new EntityReference();
            // Any type other than 8 is treated as a team, including invalid codes.
            assignee.LogicalName = (Convert.ToInt32(objType) == 8) ? "systemuser" : "team"; // 8=systemuser, 9=team
            assignee.Id = new Guid(objId.ToString());
            request["Assignee"] = assignee;

            // set the target
            EntityReference target = new EntityReference();
            target.LogicalName = entity.Name;
            target.Id = id;
            request["Target"] = target;

            return request;
        }

        /// <summary>
        /// Create a parent business unit update request
        /// </summary>
        /// <param name="entity">The entity to construct the update request from</param>
        /// <param name="id">The unique identifier of the entity</param>
        /// <returns>Returns an update request only if the entity has the appropriate parts to warrent the update</returns>
        private OrganizationRequest GetUpdateParentBusinessunitRequest(IDynamicsEntity entity, Guid id)
        {
            // get parent business unit
            object propertyValue = entity.GetEntityPropertyValue("parentbusinessunitid");
            // Only sent when parentbusinessunitid is set on the row.
            if (null == propertyValue)
            {
                return null;
            }

            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "SetParentBusinessUnit";
            request["BusinessUnitId"] = id;
            request["ParentId"] = new Guid(propertyValue.ToString());
            return request;
        }

        /// <summary>
        /// Update the parent system user
        /// </summary>
        /// <param name="entity">The entity to retrieve the update information from</param>
        /// <param name="id">The entity unique identifier</param>
        /// <returns>Returns an update request to process if the entity is properly constructed to handle the parent system user</returns>
        private OrganizationRequest GetUpdateParentSystemuserRequest(IDynamicsEntity entity, Guid id)
        {
            // get parent business unit
            object propertyValue = entity.GetEntityPropertyValue("parentsystemuserid");
            // Only sent when parentsystemuserid is set on the row.
            if (null == propertyValue)
            {
                return null;
            }

            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "SetParentSystemUser";
            request["UserId"] = id;
            request["ParentId"] = new Guid(propertyValue.ToString());
            return request;
        }

        /// <summary>
        /// Retrieve a sales order update request instance
        /// </summary>
        /// <param name="id">The id of the dynamic entity</param>
        /// <param name="state">The state of the dynamic entity</param>
        /// <param name="status">The status of the dynamic entity</param>
        /// <returns>Returns an update request instance with the requested properties set appropriately</returns>
        private OrganizationRequest GetUpdateSalesOrderRequest(Guid id, int state, int status)
        {
            OrganizationRequest request = new OrganizationRequest();
            // States 0 and 1 use plain SetState, 2 and 3 use close requests, and 4 converts the
            // order to an invoice.
            switch (state)
            {
                case 0: // open
                case 1: // submitted
                    {
                        request.RequestName = "SetState";
                        EntityReference reference = new EntityReference();
                        reference.LogicalName = "salesorder";
                        reference.Id = id;
                        request["EntityMoniker"] = reference;
                        OptionSetValue stateValue = new OptionSetValue();
                        stateValue.Value = state;
                        request["State"] = stateValue;
                        OptionSetValue statusValue = new OptionSetValue();
                        statusValue.Value = status;
                        request["Status"] = statusValue;
                        return request;
                    }
                case 2: // canceled
                    request.RequestName = "CancelSalesOrder";
                    Entity cancelEntity = new Entity();
                    cancelEntity.LogicalName = "salesorder";
                    cancelEntity.Id = id;
                    request["OrderClose"] = cancelEntity;
                    OptionSetValue cancelStatus = new OptionSetValue();
                    cancelStatus.Value = status;
                    request["Status"] = cancelStatus;
                    return request;
                case 3: // fulfilled
                    request.RequestName = "FulfillSalesOrder";
                    Entity fulfilledEntity = new Entity();
                    fulfilledEntity.LogicalName = "salesorder";
                    fulfilledEntity.Id = id;
                    request["OrderClose"] = fulfilledEntity;
                    OptionSetValue fulfilledStatus = new OptionSetValue();
                    fulfilledStatus.Value = status;
                    request["Status"] = fulfilledStatus;
                    return request;

                case 4:  // invoiced
                    request.RequestName = "ConvertSalesOrderToInvoice";
                    request["SalesOrderId"] = id;
                    ColumnSet invoice = new ColumnSet();
                    invoice.Columns = new string[] { "invoiceid", "totalamount" };
                    request["ColumnSet"] = invoice;
                    return request;

                // For an unknown state the request has no name, so executing it will fail on the
                // server.
                default:
                    return request;
            }
        }

        /// <summary>
        ///  Get an update status code request
        /// </summary>
        /// <param name="entity">The entity used to create the update request</param>
        /// <param name="id">The id of the entity</param>
        /// <returns></returns>
        private OrganizationRequest GetUpdateStatusCodeRequest(IDynamicsEntity entity, Guid id)
        {
            // get the state
            object objState = _connection.GetAttributeCode(entity.Name, "statecode", entity.GetEntityPropertyValue("statecode"));
            if (null == objState)
            {
                return null;
            }

            // get the status
            object objStatus = entity.GetEntityPropertyValue("statuscode");
            if (null == objStatus)
            {
                // retrieve the first available status
                objStatus = -1;
            }

            // check for supported states
            if (entity.Name.Equals("opportunity", StringComparison.OrdinalIgnoreCase))
            {
                return this.GetUpdateOpportunityRequest(id, Convert.ToInt32(objState), Convert.ToInt32(objStatus));
            }

            else if (entity.Name.Equals("salesorder", StringComparison.OrdinalIgnoreCase))
            {
                return this.GetUpdateSalesOrderRequest(id, Convert.ToInt32(objState), Convert.ToInt32(objStatus));
            }

            else if (entity.Name.Equals("incident", StringComparison.OrdinalIgnoreCase) && (int)objState == 1)
            {
                return GetResolveIncidentRequest(id, Convert.ToInt32(objStatus));
            }
            // default state update
            OrganizationRequest request = new OrganizationRequest();
            request.RequestName = "SetState";
            EntityReference reference = new EntityReference();
            reference.LogicalName = entity.Name;
            reference.Id = id;
            request["EntityMoniker"] = reference;
            OptionSetValue state = new OptionSetValue();
            state.Value = Convert.ToInt32(objState);
            request["State"] = state;
            OptionSetValue status = new OptionSetValue();
            status.Value = Convert.ToInt32(objStatus);
            request["Status"] = status;

            return request;
        }

        /// <summary>
        /// Resolved incidents get no state update request
        /// </summary>
        /// <param name="id">The id of the incident</param>
        /// <param name="status">The status of the incident</param>
        /// <returns>Always returns null</returns>
        private static OrganizationRequest GetResolveIncidentRequest(Guid id, int status)
        {
            // Returning null skips the resolve state change for incidents; callers treat null as
            // nothing to send.
            return null;
        }
    
        /// <summary>
        /// Gets the upsert action to execute for a multiple execute
        /// </summary>
        /// <param name="entity">The dynamics entity to push</param>
        /// <param name="detectDuplicateRecords">True if the duplicate records should be detected, otherwise false.</param>
        public ExecuteMultipleAction GetUpsertActionForMultipleExecute(IDynamicsEntity entity,
            bool detectDuplicateRecords)
        {
            // A row that has a primary key value is updated; a row without one is created.
            bool isCreateAction = true;


            if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
            {
                isCreateAction = false;
            }

            if (isCreateAction)
            {
                // When the create path returns null, null is returned, as on the update path.
                var action = this.GetCreateActionForMultipleExecute(entity, detectDuplicateRecords, entity.PrimaryKey);
                if (action != null)
                {
                    action.Entity = entity;
                    action.Action = "Insert";
                }
                return action;
            }
            else
            {
                // The update path is used with its own "Update" action label.
                var action = this.GetUpdateActionForMultipleExecute(entity, detectDuplicateRecords);
                return action;
            }
        }
       
        /// <summary>
        /// Upsert a crm record
        /// </summary>
        /// <param name="entity">The dynamics entity to push</param>
        /// <param name="detectDuplicateRecords">True if the duplicate records should be detected, otherwise false.</param>
        public Guid UpsertRecordOnCrm(IDynamicsEntity entity, bool detectDuplicateRecords)
        {
            // Tries a create when no key is supplied. On a duplicate error, when detection is on,
            // it finds the match and updates it instead.
            Guid primaryKey = Guid.Empty;

            // check for create or update 
            bool isCreateAction = true;
            if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
            {
                isCreateAction = false;
            }

            // update or create accordingly
            if (isCreateAction)
            {
                try
                {
                   // The key name is passed as the key to ignore, so the server assigns the id.
                   primaryKey = this.CreateRecordOnCrm(entity, detectDuplicateRecords, entity.PrimaryKey );
                }
                catch (Exception ex)
                {
                    // if the specified duplicate records, we need to handle them
                    if (detectDuplicateRecords)
                    {
                        // check for a duplicate record error
                        if (!ex.Message.Contains("duplicate"))
                        {
                            throw;
                        }

                        // find the duplicate records
                        Entity foundMatch = this.FindMatchingRecord(entity);

                        // get the primary key
                        var cache = _connection.GetOrCreateEntityDictionary()[entity.Name];

                        // Throws if no match was found, because foundMatch is dereferenced without
                        // a null check.
                        primaryKey = (Guid)GetAttributeByName(foundMatch.Attributes, cache.PrimaryKey);

                        // set the primary key on the update key
                        IDynamicsEntity updateEntity = entity.Clone();
                        // The key is always added, since the create path only runs when the row
                        // had no key value.
                        int index = updateEntity.AddEntityProperty(cache.PrimaryKey, (int)DynamicsConnection.EntityPropertiesEnum.UniqueidentifierEditor, string.Empty);
                        updateEntity.SetEntityPropertyValue(index, primaryKey);

                        // update the record
                        return this.UpdateRecordOnCrm(updateEntity, detectDuplicateRecords);
                    }
                    else
                    {
                        // nothing special
                        throw;
                    }
                }
            }
            else
            {
                primaryKey = this.UpdateRecordOnCrm(entity, detectDuplicateRecords);
            }

            return primaryKey;
        }

        #endregion


        #region Helpers

        /// <summary>
        /// Is the entity attribute the primary key for an entity
        /// </summary>
        /// <param name="entity">The entity being tested</param>
        /// <param name="attribute">The attribute being tested</param>
        /// <returns>Returns true if the entity attribute is the primary key for the entity, otherwise false</returns>
        public static bool IsPrimaryKeyAttribute(string entity, string attribute)
        {
            // Link entities use a parent id as their key field: the campaign activity, campaign or
            // list.
            Hashtable supportPrimaryKeys= new Hashtable();
            supportPrimaryKeys["campaignactivityitem"] = new string[] { "campaignactivityid" };
            supportPrimaryKeys["campaignitem"] = new string[] { "campaignid" };
            supportPrimaryKeys["listmember"] = new string[] { "listid" };

            // Entity names are matched in lower case; attributes are matched ignoring case.
            entity = entity.ToLower();
            if (!supportPrimaryKeys.Contains(entity))
            {
                return false;
            }

            string[] attributes = (string[])supportPrimaryKeys[entity];
            return Array.Exists(attributes, item => item.Equals(attribute, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Link entities can only be created, so none of their attributes can be updated. The
        /// entity name here is case-sensitive.
        /// </summary>
        public static bool IsAttributeUpdateable(string entity, string attribute)
        {
            // creates do not support updates
            if (_customCreateEntities.Contains(entity))
            {
                return false;
            }
            // Only the special attributes sent as separate requests count as updatable here.
            return customUpdateEntities.Contains(attribute.ToLower());
        }

        /// <summary>
        /// Is the entity.attribute combination valid for a create operation
        /// </summary>
        /// <param name="entity">The CRM entity to update</param>
        /// <param name="attribute">The CRM attribute to update</param>
        /// <returns>Returns true if the entity.attribute combination is valid for create operations, otherwise false</returns>
        public static bool IsAttributeCreateable(string entity, string attribute)
        {
            Hashtable createableAttributes = new Hashtable();
            createableAttributes["stringmap"] = new string[] { "attributename", "attributevalue", "langid", "objecttypecode", "value" };

            entity = entity.ToLower();
            // statecode is createable on every entity, because CreateRecordOnCrm sends it as a
            // follow-up state request.
            if (attribute.Equals("statecode", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
            // Apart from statecode, only stringmap lists createable attributes; every other entity
            // returns false.
            if (!createableAttributes.Contains(entity))
            {
                return false;
            }

            string[] attributes = (string[])createableAttributes[entity];
            return Array.Exists(attributes, item => item.Equals(attribute, StringComparison.OrdinalIgnoreCase));
        }

        #endregion Helpers
    }
}
