/*
 * Talks to a CRM organization service for a DynamicsConnection, which supplies the settings, the
 * cached entity metadata and the option-set lookups. Connect asks the discovery service for the
 * organizations and picks the one whose friendly name matches the configured name. It then opens
 * an organization client on that organization's OrganizationService endpoint, which the methods
 * that send organization requests use, so Connect must run first and Close releases both clients.
 * Writes go out either at once (InsertEntity, UpsertEntity, DeleteEntity, WriteEntity) or as
 * ExecuteMultipleAction objects that ExecuteMultiple sends in one batch, mapping each response
 * back to its action by request reference. The names account, product and systemuser take their
 * own request paths, special attributes add follow-up requests after the main write, and query
 * results become XML strings through small nested writer classes that call back into the
 * formatting methods.
 */
using System;
using System.Net;
using System.Web.Services;
using System.Xml;
using System.ServiceModel;
using Microsoft.IdentityModel;
using System.IdentityModel;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;
using System.Text;
using Microsoft.Win32;
using System.Text.RegularExpressions;
using System.Globalization;
using System.Security;
using A;
using System.Linq;
using System.Collections.Generic;
using System.Threading;
using System.ServiceModel.Channels;
using System.Collections;
using System.IO;
using OrganizationService = GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
	internal class Dynamics2011Service
	{
		/// <summary>
		/// Used by the required-property checks below; a missing accountid, for example, gives
		/// "Property 'accountid' was not found."
		/// </summary>
		private const string PropertyNotFoundMessage = "Property '{0}' was not found.";

		/// <summary>
		/// Thrown by GetSelectedOrganization when no discovered organization has the configured
		/// friendly name, which makes Connect fail.
		/// </summary>
		private const string InvalidOrganizationMessage = "Invalid organization was specified. Enter a valid organization.";

		/// <summary>
		/// Cuts the SOAP envelope out of an exception message. The last group matches any
		/// character, newlines included, and is greedy, so the match runs to the last closing
		/// envelope tag in the message.
		/// </summary>
		private const string SoapEnvelopePattern = "<S:Envelope.*>([\\w|\\W])*</S:Envelope>";

		/// <summary>
		/// Both XPaths rely on the prefixes S and psf being declared as attributes of the envelope
		/// element itself, because TryExtractSoapFault registers namespaces only from those
		/// attributes.
		/// </summary>
		private const string ReasonXPath = ".//S:Reason";

		/// <summary>
		/// Optional detail appended under the reason; when this node is missing the message is just
		/// the reason.
		/// </summary>
		private const string InternalErrorXPath = ".//psf:internalerror/psf:text";

		/// <summary>
		/// Source of server, proxy and organization settings, of the cached entity metadata and of
		/// the option-set name lookups used throughout.
		/// </summary>
		private DynamicsConnection connection;

		/// <summary>
		/// Created by Connect; disposed and set to null by Close or when Connect fails.
		/// </summary>
		private DiscoveryServiceClient discoveryClient;

		/// <summary>
		/// Filled by Connect from the discovery response and read by GetSelectedOrganization and
		/// GetOrganizationNames; it stays null until Connect has fetched the list.
		/// </summary>
		private OrganizationDetail[] organizations;

		/// <summary>
		/// Created by Connect only when an organization name is configured; each organization
		/// request in this class is sent through it, directly or via GetService.
		/// </summary>
		private OrganizationService.OrganizationServiceClient organizationClient;

		/// <summary>
		/// Entity names that get their own insert and delete requests instead of Create and Delete.
		/// Lookups use exact, case-sensitive matches, so "Account" is not treated as special.
		/// </summary>
		private static string[] SpecialEntities = new string[]
		{
			"account",
			"product",
			"systemuser"
		};

		/// <summary>
		/// Attributes that, on upsert, become extra requests after the main one; the order here is
		/// the order those requests are queued or executed. IsSpecialAttribute also tests names
		/// against this list.
		/// </summary>
		private static string[] SpecialAttributes = new string[]
		{
			"statecode",
			"activitytypecode",
			"addresstypecode",
			"customertypecode",
			"attachedfiles"
		};

		/// <summary>
		/// Stores the connection only; nothing is contacted until Connect is called.
		/// </summary>
		public Dynamics2011Service(DynamicsConnection connection)
		{
			this.connection = connection;
		}

		/// <summary>
		/// Returns the value of the first attribute whose key matches case-insensitively. A missing
		/// attribute and one whose value is null both give null, so callers cannot tell the two
		/// apart.
		/// </summary>
		private object FindAttributeValue(AttributeCollection attributes, string attributeName)
		{
			int index = attributes.FindIndex((OrganizationService.KeyValuePair<string, object> item) => item.Key.Equals(attributeName, System.StringComparison.OrdinalIgnoreCase));
			object result;
			if (index == -1)
			{
				result = null;
			}
			else
			{
				result = attributes[index].Value;
			}
			return result;
		}

		/// <summary>
		/// Asks for at most one record (page 1, count 1), sending the entity's name as Query and
		/// the entity built with an empty exclusion name as SolutionUniqueName. Returns the first
		/// record returned, or null when the collection is empty. The duplicate-handling paths use
		/// it to find the record that a failed insert collided with.
		/// </summary>
		private Entity RetrieveExistingEntity(IDynamicsEntity entity)
		{
			Entity result = null;
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveMultiple"
			};
			organizationRequest["Query"] = entity.Name;
			organizationRequest["SolutionUniqueName"] = entity.CreateEntityWithProperties(string.Empty);
			PagingInfo pagingInfo = new PagingInfo
			{
				Count = 1,
				PageNumber = 1
			};
			organizationRequest["PagingInfo"] = pagingInfo;
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			EntityCollection entityCollection = (EntityCollection)organizationResponse["EntityCollection"];
			if (entityCollection.Entities.Length != 0)
			{
				result = entityCollection.Entities[0];
			}
			return result;
		}

		/// <summary>
		/// Works out the logical name an EntityReference attribute should carry from a companion
		/// type attribute. For ownerid it tries owneridtype and then ownerid_type, both passed
		/// through FixAttributeName; with neither present the reference keeps defaultLogicalName.
		/// </summary>
		private string ResolveReferenceLogicalName(Entity entity, string attributeName, string defaultLogicalName)
		{
			string typeAttributeName = DynamicsConnection.FixAttributeName(attributeName + "type");
			object typeValue = this.FindAttributeValue(entity.Attributes, typeAttributeName);
			if (typeValue == null)
			{
				typeAttributeName = DynamicsConnection.FixAttributeName(attributeName + "_type");
				typeValue = this.FindAttributeValue(entity.Attributes, typeAttributeName);
			}
			string result;
			if (typeValue == null)
			{
				result = defaultLogicalName;
			}
			else
			{
				// The type value becomes an integer either by parsing its string form ("8" gives
				// 8) or, when that fails, from an OptionSetValue; any other value stops the write
				// with an exception. The connection then maps the integer to a logical name.
				int value = -1;
				if (!int.TryParse(Convert.ToString(typeValue), out value))
				{
					if (!(typeValue is OptionSetValue))
					{
						throw new Exception("Unable to find logical name for property type " + typeValue.ToString());
					}
					value = ((OptionSetValue)typeValue).Value;
				}
				result = this.connection.GetOptionSetValues_Crm2011(value);
			}
			return result;
		}

		/// <summary>
		/// Matches case-insensitively on friendly name and takes the first match; organizations
		/// must already have been filled by Connect.
		/// </summary>
		private OrganizationDetail GetSelectedOrganization()
		{
			OrganizationDetail organizationDetail = Array.Find<OrganizationDetail>(this.organizations, this.IsSelectedOrganization);
			if (organizationDetail == null)
			{
				throw new System.Exception(InvalidOrganizationMessage);
			}
			return organizationDetail;
		}

		/// <summary>
		/// True when any entry has the given privilege type; Array.Exists throws
		/// ArgumentNullException when privileges is null.
		/// </summary>
		private bool HasPrivilege(SecurityPrivilegeMetadata[] privileges, PrivilegeType privilegeType)
		{
			return Array.Exists<SecurityPrivilegeMetadata>(privileges, (SecurityPrivilegeMetadata privilege) => privilege.PrivilegeType == privilegeType);
		}

		/// <summary>
		/// Rewrites, in place, the LogicalName of each EntityReference among the attributes and
		/// leaves other values alone. Create and Upsert paths call it before sending, so references
		/// carry the type named by their companion type attribute.
		/// </summary>
		private void FixReferenceLogicalNames(Entity entity)
		{
			foreach (OrganizationService.KeyValuePair<string, object> keyValuePair in entity.Attributes)
			{
				EntityReference entityReference = keyValuePair.Value as EntityReference;
				if (entityReference != null)
				{
					entityReference.LogicalName = this.ResolveReferenceLogicalName(entity, keyValuePair.Key, entityReference.LogicalName);
				}
			}
		}

		/// <summary>
		/// One RetrieveAllEntities call returning entity, privilege and relationship metadata,
		/// keyed by logical name with the raw metadata object kept alongside. GetObjectTypeCodes,
		/// GetEntityTypeCodes and GetEntityNames later cast that raw object back to EntityMetadata.
		/// </summary>
		public Dictionary<string, DynamicsConnection.DynamicsEntityMetadata> RetrieveEntityMetadata()
		{
			Dictionary<string, DynamicsConnection.DynamicsEntityMetadata> entityMetadataByName = new Dictionary<string, DynamicsConnection.DynamicsEntityMetadata>();
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveAllEntities"
			};
			organizationRequest["RetrieveAsIfPublished"] = false;
			organizationRequest["EntityFilters"] = (EntityFilters.Entity | EntityFilters.Privileges | EntityFilters.Relationships);
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			EntityMetadata[] entityMetadataItems = (EntityMetadata[])organizationResponse["EntityMetadata"];
			foreach (EntityMetadata entityMetadata in entityMetadataItems)
			{
				DynamicsConnection.DynamicsEntityMetadata entityInfo = new DynamicsConnection.DynamicsEntityMetadata
				{
					entityMetadata = entityMetadata,
					Name = entityMetadata.LogicalName,
					PrimaryKey = entityMetadata.PrimaryIdAttribute
				};
				// A repeated logical name overwrites the earlier entry.
				entityMetadataByName[entityInfo.Name] = entityInfo;
			}
			return entityMetadataByName;
		}

		/// <summary>
		/// Disposes the organization client before the discovery client and clears both fields, so
		/// a second call finds nothing to dispose.
		/// </summary>
		public void Close()
		{
			if (this.organizationClient != null)
			{
				this.organizationClient.Dispose();
				this.organizationClient = null;
			}
			if (this.discoveryClient != null)
			{
				this.discoveryClient.Dispose();
				this.discoveryClient = null;
			}
		}

		/// <summary>
		/// Reads the default value of a COM server registration key and returns its directory part;
		/// the third argument is what Registry.GetValue gives back when the key exists without that
		/// value. Both clients receive this folder as DeviceFolder.
		/// </summary>
		private string GetDeviceFolder()
		{
			return Path.GetDirectoryName((string)Registry.GetValue("HKEY_CLASSES_ROOT\\CLSID\\{3BE03015-48EE-49B0-A631-1714537D5A4F}\\LocalServer32", "", @"Microsoft XrmSdk.dll"));
		}

		/// <summary>
		/// Connects in two steps: discovery first, then, only if an organization name is
		/// configured, the organization service. Without a name the call ends once the organization
		/// list is fetched, which is enough for GetOrganizationNames but leaves organizationClient
		/// null.
		/// </summary>
		public void Connect()
		{
			WebProxy proxy = null;
			// A proxy is set up only when a proxy host is given; with no proxy user the default
			// credentials are used, otherwise the configured user and password.
			if (!string.IsNullOrEmpty(this.connection.ProxyHost))
			{
				proxy = new WebProxy(this.connection.ProxyHost, this.connection.ProxyPort);
				if (string.IsNullOrEmpty(this.connection.ProxyUser))
				{
					proxy.UseDefaultCredentials = true;
				}
				else
				{
					proxy.Credentials = new NetworkCredential(this.connection.ProxyUser, this.connection.ProxyPassword);
				}
			}
			this.discoveryClient = new DiscoveryServiceClient();
			this.discoveryClient.DeviceFolder = this.GetDeviceFolder();
			// The discovery address is always https on the configured host, passed through
			// _BuildUrl before use.
			this.discoveryClient.ServerUrl = DynamicsConnection._BuildUrl(string.Format("https://{0}/XRMServices/2011/Discovery.svc", this.connection.ServerHost), cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25220));
			this.discoveryClient.Username = this.connection.ServerUser;
			this.discoveryClient.Password = this.connection.ServerPassword;
			// ServerTimeout is in seconds and the client takes milliseconds: 30 becomes 30000.
			this.discoveryClient.ConnectionTimeout = this.connection.ServerTimeout * 1000;
			// UseConnectionSharing is carried to the discovery client here and copied to the
			// organization client further down.
			this.discoveryClient.UseUnsafeAuthentication = this.connection.UseConnectionSharing;
			this.discoveryClient.Proxy = proxy;
			try
			{
				RetrieveOrganizationsRequest organizationsRequest = new RetrieveOrganizationsRequest();
				RetrieveOrganizationsResponse organizationsResponse = (RetrieveOrganizationsResponse)this.discoveryClient.Execute(organizationsRequest);
				// Cached for GetSelectedOrganization and GetOrganizationNames; this field is not
				// cleared if a later step fails.
				this.organizations = organizationsResponse.Details.ToArray();
				if (!string.IsNullOrEmpty(this.connection.OrganizationName))
				{
					OrganizationDetail organizationDetail = this.GetSelectedOrganization();
					string uri = string.Empty;
					// Takes the first OrganizationService endpoint of the chosen organization;
					// when there is none, uri stays empty and the client gets an empty Url.
					foreach (System.Collections.Generic.KeyValuePair<EndpointType, string> keyValuePair in organizationDetail.Endpoints)
					{
						if (keyValuePair.Key == EndpointType.OrganizationService)
						{
							uri = keyValuePair.Value;
							break;
						}
					}
					// The organization client copies credentials, timeout, sharing flag and proxy
					// from the discovery client, so both reach the server the same way.
					this.organizationClient = new OrganizationService.OrganizationServiceClient();
					this.organizationClient.DeviceFolder = this.GetDeviceFolder();
					this.organizationClient.Url = uri;
					this.organizationClient.Username = this.discoveryClient.Username;
					this.organizationClient.Password = this.discoveryClient.Password;
					this.organizationClient.Timeout = this.discoveryClient.ConnectionTimeout;
					this.organizationClient.UnsafeAuthenticatedConnectionSharing = this.discoveryClient.UseUnsafeAuthentication;
					this.organizationClient.Proxy = this.discoveryClient.Proxy;
					OrganizationRequest request = new OrganizationRequest
					{
						RequestName = "WhoAmI"
					};
					// The WhoAmI response is not read; if the call throws, Connect fails through
					// the catch below.
					OrganizationResponse organizationResponse = this.organizationClient.Execute(request);
				}
			}
			catch (System.Exception ex)
			{
				// On any failure both clients are disposed and nulled, returning the object to its
				// unconnected state apart from organizations.
				this.discoveryClient.Dispose();
				this.discoveryClient = null;
				if (this.organizationClient != null)
				{
					this.organizationClient.Dispose();
					this.organizationClient = null;
				}
				// When the message embeds a SOAP envelope with a Reason, a new exception carries
				// just that text plus any internal error detail; otherwise the original exception
				// is rethrown with its stack intact.
				string faultText = string.Empty;
				if (this.TryExtractSoapFault(ex.Message, ref faultText))
				{
					throw new System.Exception(faultText);
				}
				throw;
			}
		}

		/// <summary>
		/// Pulls readable fault text out of an exception message. It returns false without touching
		/// errorText when there is no envelope, no root element or no Reason node, and true with
		/// errorText set when a Reason is found.
		/// </summary>
		private bool TryExtractSoapFault(string message, ref string errorText)
		{
			Regex regex = new Regex(SoapEnvelopePattern);
			string envelope = regex.Match(message).ToString();
			XmlDocument xmlDocument = new XmlDocument();
			// With XmlResolver null, no external DTDs or entities are fetched while the envelope
			// loads.
			xmlDocument.XmlResolver = null;
			bool result;
			if (string.IsNullOrEmpty(envelope))
			{
				result = false;
			}
			else
			{
				try
				{
					xmlDocument.LoadXml(envelope);
					XmlElement documentElement = xmlDocument.DocumentElement;
					if (documentElement == null)
					{
						result = false;
					}
					else
					{
						// Each attribute on the root becomes a prefix mapping by its local name,
						// so xmlns:S registers prefix S; prefixes declared only on inner elements
						// stay unknown to the XPaths.
						XmlNamespaceManager xmlNamespaceManager = new XmlNamespaceManager(xmlDocument.NameTable);
						foreach (XmlAttribute xmlAttribute in documentElement.Attributes)
						{
							xmlNamespaceManager.AddNamespace(xmlAttribute.LocalName, xmlAttribute.Value);
						}
						XmlNode reasonNode = documentElement.SelectSingleNode(ReasonXPath, xmlNamespaceManager);
						XmlNode internalErrorNode = documentElement.SelectSingleNode(InternalErrorXPath, xmlNamespaceManager);
						if (reasonNode == null)
						{
							result = false;
						}
						else
						{
							errorText = reasonNode.InnerText;
							if (internalErrorNode == null)
							{
								result = true;
							}
							else
							{
								// Joined with CRLF so the internal error appears on its own line
								// under the reason.
								errorText = errorText + "\r\n" + internalErrorNode.InnerText;
								result = true;
							}
						}
					}
				}
				catch
				{
					// Any exception from LoadXml or SelectSingleNode, including an XPath prefix
					// that was never registered, ends here with empty text and false.
					errorText = string.Empty;
					result = false;
				}
			}
			return result;
		}

		/// <summary>
		/// Builds a batch upsert for an existing record. The key named by the cached metadata's
		/// PrimaryKey must be present and in Guid text form; a missing key throws with
		/// PropertyNotFoundMessage and bad text throws from the Guid constructor. Returns null when
		/// there is neither a main upsert nor any special-attribute request.
		/// </summary>
		public ExecuteMultipleAction CreateUpsertAction(IDynamicsEntity entity, bool bypassPlugins)
		{
			ExecuteMultipleAction executeMultipleAction = null;
			DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
			object entityPropertyValue = entity.GetEntityPropertyValue(entityInfo.PrimaryKey);
			if (entityPropertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, entityInfo.PrimaryKey));
			}
			Guid id = new Guid(entityPropertyValue.ToString());
			// Built with an empty exclusion name, unlike the insert path which passes the key
			// name; the Upsert below is built only when more than one attribute came back.
			Entity crmEntity = (Entity)entity.CreateEntityWithProperties(string.Empty);
			this.FixReferenceLogicalNames(crmEntity);
			if (crmEntity.Attributes.Count > 1)
			{
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "Upsert"
				};
				organizationRequest["Target"] = crmEntity;
				if (bypassPlugins)
				{
					organizationRequest["BypassCustomPluginExecution"] = false;
				}
				// FieldToReturn is empty, so ExecuteMultiple never reads an id from the response;
				// Id is set here from the input key instead.
				executeMultipleAction = new ExecuteMultipleAction(organizationRequest, "");
				executeMultipleAction.Entity = entity;
				executeMultipleAction.Action = "Upsert";
				executeMultipleAction.Id = new Guid?(id);
			}
			// Each special attribute present on the entity becomes a child request, or the main
			// request when no upsert was built. Children run in the same batch, straight after
			// the upsert, against the same id.
			foreach (string attributeName in Dynamics2011Service.SpecialAttributes)
			{
				OrganizationRequest specialAttributeRequest = this.CreateSpecialAttributeRequest(attributeName, entity, id);
				if (specialAttributeRequest != null)
				{
					if (executeMultipleAction == null)
					{
						executeMultipleAction = new ExecuteMultipleAction(specialAttributeRequest, "");
						executeMultipleAction.Entity = entity;
						executeMultipleAction.Action = "Upsert";
						executeMultipleAction.Id = new Guid?(id);
					}
					else
					{
						executeMultipleAction.ChildRequests.Add(specialAttributeRequest);
					}
				}
			}
			return executeMultipleAction;
		}

		/// <summary>
		/// Builds a batch create. Special entity names get their dedicated request; every other
		/// name becomes a Create.
		/// </summary>
		public ExecuteMultipleAction CreateInsertAction(IDynamicsEntity entity, bool bypassPlugins, string primaryKey)
		{
			ExecuteMultipleAction insertAction = null;
			insertAction = this.CreateSpecialInsertAction(entity);
			ExecuteMultipleAction result;
			if (insertAction != null)
			{
				result = insertAction;
			}
			else
			{
				// primaryKey names the key attribute left out of the entity, so the server
				// assigns the new id. A record with no attributes yields no action, and null is
				// returned.
				Entity crmEntity = (Entity)entity.CreateEntityWithProperties(primaryKey);
				this.FixReferenceLogicalNames(crmEntity);
				if (crmEntity.Attributes.Count > 0)
				{
					OrganizationRequest organizationRequest = new OrganizationRequest
					{
						RequestName = "Create"
					};
					organizationRequest["Target"] = crmEntity;
					if (bypassPlugins)
					{
						organizationRequest["BypassCustomPluginExecution"] = false;
					}
					// FieldToReturn "id" makes ExecuteMultiple read the new record's id from the
					// response's id result into Id.
					insertAction = new ExecuteMultipleAction(organizationRequest, "id");
					insertAction.Entity = entity;
					result = insertAction;
				}
				else
				{
					result = null;
				}
			}
			return result;
		}

		/// <summary>
		/// Runs the batch, then retries as upserts the actions that failed with a duplicate or
		/// uniqueness error, aimed at the record already on the server. An error counts when its
		/// lowercased message contains "duplicate" or "unique", so "Duplicate record" qualifies;
		/// other failures keep their error. With updateDuplicates false nothing is retried, but the
		/// second ExecuteMultiple is still called with an empty collection.
		/// </summary>
		public void ExecuteWithDuplicateHandling(ref ExecuteMultipleCollection actions, bool updateDuplicates)
		{
			this.ExecuteMultiple(ref actions);
			ExecuteMultipleCollection executeMultipleCollection = new ExecuteMultipleCollection();
			System.Collections.Generic.Dictionary<ExecuteMultipleAction, ExecuteMultipleAction> originalActions = new System.Collections.Generic.Dictionary<ExecuteMultipleAction, ExecuteMultipleAction>();
			foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> keyValuePair in actions.GetActions())
			{
				if (!string.IsNullOrEmpty(keyValuePair.Value.ErrorMessage))
				{
					if (!keyValuePair.Value.ErrorMessage.ToLower().Contains("duplicate"))
					{
						if (!keyValuePair.Value.ErrorMessage.ToLower().Contains("unique"))
						{
							continue;
						}
					}
					if (updateDuplicates)
					{
						OrganizationRequest organizationRequest = (OrganizationRequest)keyValuePair.Value.Request;
						IDynamicsEntity entity = keyValuePair.Value.Entity;
						// The colliding record is looked up through RetrieveExistingEntity; if
						// none comes back the whole retry throws instead of skipping this action.
						Entity existingEntity = this.RetrieveExistingEntity(entity);
						if (existingEntity == null)
						{
							throw new System.Exception("isupdate was true and entity is null");
						}
						DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
						// The existing record's key is read from its attributes, matched
						// case-insensitively on the metadata's primary key name, and cast to Guid.
						Guid guid = (Guid)this.FindAttributeValue(existingEntity.Attributes, entityInfo.PrimaryKey);
						// A clone receives the existing key so the original entity is left as it
						// was; 15 is passed as the property type when the key property has to be
						// added.
						IDynamicsEntity dynamicsEntity = entity.Clone();
						if (!dynamicsEntity.DoesPropertyExist(entityInfo.PrimaryKey))
						{
							int index = dynamicsEntity.AddEntityProperty(entityInfo.PrimaryKey, 15, string.Empty);
							dynamicsEntity.SetEntityPropertyValue(index, guid);
						}
						else
						{
							dynamicsEntity.SetEntityPropertyValue(entityInfo.PrimaryKey, guid);
						}
						// updateDuplicates is passed on as the bypassPlugins argument of
						// CreateUpsertAction.
						ExecuteMultipleAction executeMultipleAction = this.CreateUpsertAction(dynamicsEntity, updateDuplicates);
						executeMultipleAction.Id = new Guid?(guid);
						executeMultipleAction.Entity = dynamicsEntity;
						// The original action takes the id of the record it updates.
						keyValuePair.Value.Id = new Guid?(guid);
						keyValuePair.Value.Action = "Upsert";
						executeMultipleCollection.AddAction(executeMultipleAction);
						originalActions[executeMultipleAction] = keyValuePair.Value;
					}
				}
			}
			// The retries go out as one further batch, and ExecuteMultiple fills their error
			// fields, which are copied back below.
			this.ExecuteMultiple(ref executeMultipleCollection);
			foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> retried in executeMultipleCollection.GetActions())
			{
				// The retry's outcome goes back to the action that queued it, even when two rows
				// match the same existing record. Its entity and error fields are replaced.
				ExecuteMultipleAction originalAction = originalActions[retried.Value];
				originalAction.Entity = retried.Value.Entity;
				originalAction.ErrorCode = retried.Value.ErrorCode;
				originalAction.ErrorMessage = retried.Value.ErrorMessage;
			}
		}

		/// <summary>
		/// Sends one ExecuteMultiple request built from the actions and writes each response back
		/// onto the action it belongs to. Actions whose ErrorCode is already non-zero are left out,
		/// so a failed action is not resent. The collection is changed in place; the ref parameter
		/// is never reassigned.
		/// </summary>
		public void ExecuteMultiple(ref ExecuteMultipleCollection actions)
		{
			OrganizationRequestCollection organizationRequestCollection = new OrganizationRequestCollection();
			// Each action's main request is followed straight away by its child requests, so
			// children run in the batch right after their parent.
			foreach (System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> keyValuePair in from action in actions.GetActions()
			where action.Value.ErrorCode == 0
			select action)
			{
				organizationRequestCollection.Add((OrganizationRequest)keyValuePair.Value.Request);
				if (keyValuePair.Value.ChildRequests.Count > 0)
				{
					organizationRequestCollection.AddRange(keyValuePair.Value.ChildRequests.Cast<OrganizationRequest>());
				}
			}
			// ContinueOnError keeps one failing request from stopping the rest; ReturnResponses
			// makes successful requests return results too, which the id read below needs.
			ExecuteMultipleSettings executeMultipleSettings = new ExecuteMultipleSettings
			{
				ContinueOnError = true,
				ReturnResponses = true
			};
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "ExecuteMultiple",
				["Settings"] = executeMultipleSettings,
				["Requests"] = organizationRequestCollection
			};
			// RequestIndex points into the collection that was sent, not into actions, which is
			// why the request is looked up there first.
			foreach (ExecuteMultipleResponseItem executeMultipleResponseItem in (OrganizationResponseCollection)this.organizationClient.Execute(organizationRequest)["Responses"])
			{
				OrganizationRequest sentRequest = organizationRequestCollection[executeMultipleResponseItem.RequestIndex];
				if (sentRequest != null)
				{
					// The owning action is found by reference equality on its Request object or
					// one of its child requests. A request that matches no action yields a default
					// pair whose Value is null, and that response is skipped.
					ExecuteMultipleAction executeMultipleAction = actions.GetActions().FirstOrDefault((System.Collections.Generic.KeyValuePair<int, ExecuteMultipleAction> action) => action.Value.Request == sentRequest || action.Value.ChildRequests.Cast<object>().Contains(sentRequest)).Value;
					if (executeMultipleAction != null)
					{
						if (executeMultipleResponseItem.Response != null)
						{
							// The id is read only when results came back and the action names a
							// result field, such as "id" for Create, "Entity" for the account and
							// product SetState and "UserId" for WhoAmI; the value goes through
							// ToString and must be Guid text.
							if (executeMultipleResponseItem.Response.Results.Count > 0 && !string.IsNullOrEmpty(executeMultipleAction.FieldToReturn))
							{
								executeMultipleAction.Id = new Guid?(new Guid(executeMultipleResponseItem.Response[executeMultipleAction.FieldToReturn].ToString()));
							}
						}
						// A fault on a parent or on one of its children lands on the same action;
						// if several fail, the last response processed wins.
						if (executeMultipleResponseItem.Fault != null)
						{
							executeMultipleAction.ErrorCode = executeMultipleResponseItem.Fault.ErrorCode;
							executeMultipleAction.ErrorMessage = executeMultipleResponseItem.Fault.Message;
						}
					}
				}
			}
		}

		/// <summary>
		/// Direct, unbatched insert returning the new id. Special entity names go to their
		/// dedicated insert; otherwise a Create is sent, followed by a statecode request when one
		/// is built, and statecode is the only special attribute applied here. With no attributes
		/// left after excluding primaryKey, nothing is sent and Guid.Empty is returned.
		/// </summary>
		public Guid InsertEntity(IDynamicsEntity entity, bool bypassPlugins, string primaryKey)
		{
			Guid guid = Guid.Empty;
			// A non-null result means the entity was one of the special names and has already been
			// handled.
			Guid? guid2 = this.InsertSpecialEntity(entity);
			Guid result;
			if (guid2 != null)
			{
				result = guid2.Value;
			}
			else
			{
				Entity crmEntity = (Entity)entity.CreateEntityWithProperties(primaryKey);
				this.FixReferenceLogicalNames(crmEntity);
				if (crmEntity.Attributes.Count > 0)
				{
					OrganizationRequest organizationRequest = new OrganizationRequest
					{
						RequestName = "Create"
					};
					organizationRequest["Target"] = crmEntity;
					if (bypassPlugins)
					{
						organizationRequest["BypassCustomPluginExecution"] = false;
					}
					// The Create response's id result is the new record's key, and the state
					// request below targets it.
					guid = (Guid)this.organizationClient.Execute(organizationRequest)["id"];
					OrganizationRequest specialAttributeRequest = this.CreateSpecialAttributeRequest("statecode", entity, guid);
					if (specialAttributeRequest != null)
					{
						this.organizationClient.Execute(specialAttributeRequest);
					}
				}
				result = guid;
			}
			return result;
		}

		/// <summary>
		/// Dispatches on the exact entity name; null means the name is not special and the caller
		/// builds an ordinary Create.
		/// </summary>
		private ExecuteMultipleAction CreateSpecialInsertAction(IDynamicsEntity entity)
		{
			if (Dynamics2011Service.SpecialEntities.Contains(entity.Name))
			{
				string name = entity.Name;
				if (!(name == "account"))
				{
					if (!(name == "product"))
					{
						if (name == "systemuser")
						{
							return this.CreateSystemUserInsertAction(entity);
						}
					}
					else
					{
						return this.CreateProductInsertAction(entity);
					}
				}
				else
				{
					return this.CreateAccountInsertAction(entity);
				}
			}
			return null;
		}

		/// <summary>
		/// Same dispatch as CreateSpecialInsertAction but executes at once; a null result tells
		/// InsertEntity to fall back to Create.
		/// </summary>
		private Guid? InsertSpecialEntity(IDynamicsEntity entity)
		{
			Guid? result;
			if (Dynamics2011Service.SpecialEntities.Contains(entity.Name))
			{
				string name = entity.Name;
				if (!(name == "account"))
				{
					if (!(name == "product"))
					{
						if (name == "systemuser")
						{
							result = new Guid?(this.InsertSystemUser(entity));
							return result;
						}
					}
					else
					{
						result = new Guid?(this.InsertProduct(entity));
						return result;
					}
				}
				else
				{
					result = new Guid?(this.InsertAccount(entity));
					return result;
				}
			}
			result = default(Guid?);
			return result;
		}

		/// <summary>
		/// Inserts an account through a SetState request with EntityId from accountid, State from
		/// statuscode and DynamicEntity from statecode. All three must be present and the first two
		/// must be Guid text, or an exception is thrown before anything is sent. The Entity result
		/// is cast to Guid and returned.
		/// </summary>
		private Guid InsertAccount(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "SetState"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("accountid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "accountid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statuscode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statuscode"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statecode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statecode"));
			}
			// A numeric statecode is swapped for the name the connection maps it to, so "1"
			// becomes whatever GetOptionSetValues_Crm2011(1) returns; non-numeric text is sent as
			// given.
			string stateName = propertyValue.ToString();
			int value = -1;
			if (int.TryParse(stateName, out value))
			{
				stateName = this.connection.GetOptionSetValues_Crm2011(value);
			}
			organizationRequest["DynamicEntity"] = stateName;
			// GetService with CrmService hands back organizationClient, so this goes through the
			// same client as the other calls.
			return (Guid)((OrganizationService.OrganizationServiceClient)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService)).Execute(organizationRequest)["Entity"];
		}

		/// <summary>
		/// Batch form of InsertAccount with the same three required properties; the two build
		/// identical requests. FieldToReturn "Entity" makes ExecuteMultiple take the Id from that
		/// result.
		/// </summary>
		private ExecuteMultipleAction CreateAccountInsertAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "SetState"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("accountid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "accountid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statuscode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statuscode"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statecode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statecode"));
			}
			string stateName = propertyValue.ToString();
			int value = -1;
			if (int.TryParse(stateName, out value))
			{
				stateName = this.connection.GetOptionSetValues_Crm2011(value);
			}
			organizationRequest["DynamicEntity"] = stateName;
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "Entity")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Inserts a product through SetState with EntityId from productid, State from the property
		/// named id and DynamicEntity from statecode, the latter mapped as for accounts.
		/// </summary>
		private Guid InsertProduct(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "SetState"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("id");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "id"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statecode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statecode"));
			}
			string stateName = propertyValue.ToString();
			int value = -1;
			if (int.TryParse(stateName, out value))
			{
				stateName = this.connection.GetOptionSetValues_Crm2011(value);
			}
			organizationRequest["DynamicEntity"] = stateName;
			return (Guid)((OrganizationService.OrganizationServiceClient)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService)).Execute(organizationRequest)["Entity"];
		}

		/// <summary>
		/// Batch form of InsertProduct; the Id is read back from the Entity result.
		/// </summary>
		private ExecuteMultipleAction CreateProductInsertAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "SetState"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("id");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "id"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("statecode");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "statecode"));
			}
			string stateName = propertyValue.ToString();
			int value = -1;
			if (int.TryParse(stateName, out value))
			{
				stateName = this.connection.GetOptionSetValues_Crm2011(value);
			}
			organizationRequest["DynamicEntity"] = stateName;
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "Entity")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Sends WhoAmI carrying systemuserid as EntityId and the property named id as State, both
		/// required as Guid text, and returns the UserId result.
		/// </summary>
		private Guid InsertSystemUser(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "WhoAmI"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("systemuserid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "systemuserid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("id");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "id"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			return (Guid)organizationResponse["UserId"];
		}

		/// <summary>
		/// Batch form of InsertSystemUser; FieldToReturn "UserId" puts that result into the
		/// action's Id.
		/// </summary>
		private ExecuteMultipleAction CreateSystemUserInsertAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "WhoAmI"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("systemuserid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "systemuserid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("id");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "id"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "UserId")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Builds a batch delete. Special entity names get their dedicated request; otherwise a
		/// Delete targets a reference made from the entity name and its metadata primary key, which
		/// must be present as Guid text. No id is read back.
		/// </summary>
		public ExecuteMultipleAction CreateDeleteAction(IDynamicsEntity entity)
		{
			ExecuteMultipleAction executeMultipleAction = this.CreateSpecialDeleteAction(entity);
			if (executeMultipleAction == null)
			{
				DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
				object entityPropertyValue = entity.GetEntityPropertyValue(entityInfo.PrimaryKey);
				if (entityPropertyValue == null)
				{
					throw new System.Exception(string.Format(PropertyNotFoundMessage, entityInfo.PrimaryKey));
				}
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "Delete"
				};
				EntityReference entityReference = new EntityReference
				{
					LogicalName = entity.Name,
					Id = new Guid(entityPropertyValue.ToString())
				};
				organizationRequest["Target"] = entityReference;
				executeMultipleAction = new ExecuteMultipleAction(organizationRequest, "");
				executeMultipleAction.Entity = entity;
			}
			return executeMultipleAction;
		}

		/// <summary>
		/// Unbatched counterpart of CreateDeleteAction; when the special-entity check returns true,
		/// nothing else is sent.
		/// </summary>
		public void DeleteEntity(IDynamicsEntity entity)
		{
			if (!this.DeleteSpecialEntity(entity))
			{
				DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
				object entityPropertyValue = entity.GetEntityPropertyValue(entityInfo.PrimaryKey);
				if (entityPropertyValue == null)
				{
					throw new System.Exception(string.Format(PropertyNotFoundMessage, entityInfo.PrimaryKey));
				}
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "Delete"
				};
				EntityReference entityReference = new EntityReference
				{
					LogicalName = entity.Name,
					Id = new Guid(entityPropertyValue.ToString())
				};
				organizationRequest["Target"] = entityReference;
				this.organizationClient.Execute(organizationRequest);
			}
		}

		/// <summary>
		/// Runs the dedicated delete for account, product or systemuser and returns true; any other
		/// name returns false. It uses its own copy of the SpecialEntities names.
		/// </summary>
		private bool DeleteSpecialEntity(IDynamicsEntity entity)
		{
			bool result;
			if (new string[]
			{
				"account",
				"product",
				"systemuser"
			}.Contains(entity.Name))
			{
				string name = entity.Name;
				if (!(name == "account"))
				{
					if (!(name == "product"))
					{
						if (name == "systemuser")
						{
							this.DeleteSystemUser(entity);
							result = true;
							return result;
						}
					}
					else
					{
						this.DeleteProduct(entity);
						result = true;
						return result;
					}
				}
				else
				{
					this.DeleteAccount(entity);
					result = true;
					return result;
				}
			}
			result = false;
			return result;
		}

		/// <summary>
		/// Returns the dedicated delete action for the three special names, or null so
		/// CreateDeleteAction falls back to Delete.
		/// </summary>
		private ExecuteMultipleAction CreateSpecialDeleteAction(IDynamicsEntity entity)
		{
			bool isSpecialEntity = new string[]
			{
				"account",
				"product",
				"systemuser"
			}.Contains(entity.Name);
			ExecuteMultipleAction result;
			if (isSpecialEntity)
			{
				string name = entity.Name;
				if (!(name == "account"))
				{
					if (!(name == "product"))
					{
						if (name == "systemuser")
						{
							result = this.CreateSystemUserDeleteAction(entity);
							return result;
						}
					}
					else
					{
						result = this.CreateProductDeleteAction(entity);
						return result;
					}
				}
				else
				{
					result = this.CreateAccountDeleteAction(entity);
					return result;
				}
			}
			result = null;
			return result;
		}

		/// <summary>
		/// Deletes an account by sending RevokeAccess with accountid as EntityId and teamid as
		/// State; both must be present as Guid text.
		/// </summary>
		private void DeleteAccount(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RevokeAccess"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("accountid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "accountid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("teamid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "teamid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			((OrganizationService.OrganizationServiceClient)this.GetService(DynamicsConnection.ServiceTypeEnum.CrmService)).Execute(organizationRequest);
		}

		/// <summary>
		/// Batch form of DeleteAccount with the same two required properties.
		/// </summary>
		private ExecuteMultipleAction CreateAccountDeleteAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RevokeAccess"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("accountid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "accountid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("teamid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "teamid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Builds RemoveParentChild from productid; the property is read twice, so EntityId and
		/// State carry the same Guid.
		/// </summary>
		private ExecuteMultipleAction CreateProductDeleteAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RemoveParentChild"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Unbatched form of CreateProductDeleteAction, sent straight through organizationClient.
		/// </summary>
		private void DeleteProduct(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RemoveParentChild"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("productid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "productid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			this.organizationClient.Execute(organizationRequest);
		}

		/// <summary>
		/// Builds AddUserToRecordTeam with systemuserid as EntityId and teamid as State, both
		/// required as Guid text.
		/// </summary>
		private ExecuteMultipleAction CreateSystemUserDeleteAction(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "AddUserToRecordTeam"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("systemuserid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "systemuserid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("teamid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "teamid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			ExecuteMultipleAction result = new ExecuteMultipleAction(organizationRequest, "")
			{
				Entity = entity
			};
			return result;
		}

		/// <summary>
		/// Unbatched form of CreateSystemUserDeleteAction.
		/// </summary>
		private void DeleteSystemUser(IDynamicsEntity entity)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "AddUserToRecordTeam"
			};
			object propertyValue = null;
			propertyValue = entity.GetEntityPropertyValue("systemuserid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "systemuserid"));
			}
			organizationRequest["EntityId"] = new Guid(propertyValue.ToString());
			propertyValue = entity.GetEntityPropertyValue("teamid");
			if (propertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, "teamid"));
			}
			organizationRequest["State"] = new Guid(propertyValue.ToString());
			this.organizationClient.Execute(organizationRequest);
		}

		/// <summary>
		/// Runs a Fetch query and renders the records through FormatEntities, which writes each
		/// record's raw attributes and then the selected ones. attributes must not be null, or
		/// FormatEntities throws; a null response gives an empty string.
		/// </summary>
		public string FetchXml(string query, IDynamicsAttribute[] attributes)
		{
			FetchExpression fetchExpression = new FetchExpression
			{
				Query = query
			};
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "Fetch",
				["FetchXml"] = fetchExpression
			};
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			string result;
			if (organizationResponse != null)
			{
				result = this.FormatEntities(organizationResponse, attributes);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Requests one page of records for entityName, by default page 1 with 5000 rows, and
		/// renders the BusinessEntityChanges result through FormatChanges. filter is passed through
		/// as given, null included.
		/// </summary>
		public string RetrieveChanges(string entityName, string[] columns, int pageNumber = 1, int pageSize = 5000, string filter = null)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveMultiple",
				["DynamicEntity"] = entityName
			};
			ColumnSet columnSet = new ColumnSet
			{
				Columns = columns
			};
			organizationRequest["ColumnSet"] = columnSet;
			organizationRequest["PagingInfo"] = new PagingInfo
			{
				Count = pageSize,
				PageNumber = pageNumber
			};
			organizationRequest["Filter"] = filter;
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			string result;
			if (organizationResponse != null)
			{
				result = this.FormatChanges(organizationResponse);
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Wraps one row per changed item in a NewOrUpdatedContent element. Unlike FormatEntities
		/// it writes the wrapper even when no row was produced, and returns an empty string only
		/// when the response has no BusinessEntityChanges.
		/// </summary>
		private string FormatChanges(OrganizationResponse response)
		{
			Dynamics2011Service.ChangeWriter changeWriter = new Dynamics2011Service.ChangeWriter();
			changeWriter.Owner = this;
			BusinessEntityChanges businessEntityChanges = response["BusinessEntityChanges"] as BusinessEntityChanges;
			string result;
			if (businessEntityChanges == null)
			{
				result = string.Empty;
			}
			else
			{
				// moreData is 1 or 0 from MoreRecords; pageNumber is written as 1 whatever page
				// was asked for; the paging cookie goes, escaped, into timestamp, and DataToken
				// goes unescaped into token.
				string contentHeader = string.Format("<NewOrUpdatedContent moreData=\"{0}\" pageNumber=\"1\" timestamp=\"{1}\" token=\"{2}\">", new object[]
				{
					Convert.ToInt32(businessEntityChanges.MoreRecords),
					SecurityElement.Escape(businessEntityChanges.PagingCookie),
					businessEntityChanges.DataToken
				});
				changeWriter.Builder = new StringBuilder();
				businessEntityChanges.Changes.ToList<IChangedItem>().ForEach(new System.Action<IChangedItem>(changeWriter.AppendChange));
				changeWriter.Builder.Insert(0, contentHeader).Append("</NewOrUpdatedContent>");
				result = changeWriter.Builder.ToString();
			}
			return result;
		}

		/// <summary>
		/// Renders one change as a row element. A new or updated item uses its own entity, which
		/// gets ChangeType and id attributes added in place; any other type is cast to
		/// RemovedOrDeletedItem and reduced to ChangeType and id. Each attribute goes through the
		/// one-argument FormatAttribute.
		/// </summary>
		private string FormatChangedItem(IChangedItem changedItem)
		{
			Dynamics2011Service.ChangedItemWriter changedItemWriter = new Dynamics2011Service.ChangedItemWriter();
			changedItemWriter.Owner = this;
			if (changedItem == null)
			{
				throw new ArgumentNullException("NewOrUpdatedContentResponse");
			}
			changedItemWriter.Builder = new StringBuilder();
			Entity entity = null;
			if (changedItem.Type == ChangeType.NewOrUpdated)
			{
				entity = ((NewOrUpdatedItem)changedItem).NewOrUpdatedEntity;
				// Both added attributes are formatted like the rest: ChangeType falls through to
				// the plain-text branch as its enum name, and id, being a Guid, takes the
				// id-attribute branch.
				entity.Attributes.Add(new OrganizationService.KeyValuePair<string, object>("ChangeType", ChangeType.NewOrUpdated));
				entity.Attributes.Add(new OrganizationService.KeyValuePair<string, object>("id", entity.Id));
			}
			else
			{
				// Any type other than NewOrUpdated takes this branch, and the cast throws for an
				// item that is not a RemovedOrDeletedItem.
				EntityReference entityReference = ((RemovedOrDeletedItem)changedItem).RemovedItem;
				entity = new Entity();
				entity.Attributes = new AttributeCollection();
				entity.Attributes.Add(new OrganizationService.KeyValuePair<string, object>("ChangeType", ChangeType.RemoveOrDeleted));
				entity.Attributes.Add(new OrganizationService.KeyValuePair<string, object>("id", entityReference.Id));
			}
			entity.Attributes.ForEach(new System.Action<OrganizationService.KeyValuePair<string, object>>(changedItemWriter.AppendAttribute));
			string result;
			if (!string.IsNullOrEmpty(changedItemWriter.Builder.ToString().Trim()))
			{
				result = changedItemWriter.Builder.Insert(0, "<row>").Append("</row>").ToString();
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Renders a query response as a content element with one row per record. Returns an empty
		/// string when the response has no EntityCollection or when every row came out empty;
		/// otherwise the XML goes to the connection's _FillActivityPartyAttributes together with
		/// the selected attributes and 10.
		/// </summary>
		private string FormatEntities(OrganizationResponse response, IDynamicsAttribute[] attributes)
		{
			Dynamics2011Service.EntityListWriter entityListWriter = new Dynamics2011Service.EntityListWriter();
			entityListWriter.Owner = this;
			entityListWriter.Attributes = attributes;
			if (response == null)
			{
				throw new ArgumentNullException("RetrieveMultipleResponse");
			}
			if (entityListWriter.Attributes == null)
			{
				throw new ArgumentNullException("Attributes");
			}
			EntityCollection entityCollection = response["EntityCollection"] as EntityCollection;
			string result;
			if (entityCollection == null)
			{
				result = string.Empty;
			}
			else
			{
				// moreData is 1 or 0 from MoreRecords, pageNumber is fixed at 1, and token carries
				// the escaped paging cookie.
				string contentHeader = string.Format("<content moreData=\"{0}\" pageNumber=\"1\" token=\"{1}\">", Convert.ToInt32(entityCollection.MoreRecords), SecurityElement.Escape(entityCollection.PagingCookie));
				entityListWriter.Builder = new StringBuilder();
				entityCollection.Entities.ToList<Entity>().ForEach(new System.Action<Entity>(entityListWriter.AppendEntity));
				if (string.IsNullOrEmpty(entityListWriter.Builder.ToString().Trim()))
				{
					result = string.Empty;
				}
				else
				{
					entityListWriter.Builder.Insert(0, contentHeader).Append("</content>");
					result = this.connection._FillActivityPartyAttributes(entityListWriter.Builder.ToString(), entityListWriter.Attributes, 10);
				}
			}
			return result;
		}

		/// <summary>
		/// Writes one record as a row: first every raw attribute under its own key, then each
		/// selected attribute under the attribute's Name, so one value can appear twice. The raw
		/// pass has to come first because AppendSelectedAttribute may replace a pair's value with
		/// formatted text in place.
		/// </summary>
		private string FormatEntity(Entity entity, IEnumerable<IDynamicsAttribute> attributes)
		{
			Dynamics2011Service.EntityRowWriter entityRowWriter = new Dynamics2011Service.EntityRowWriter();
			entityRowWriter.Owner = this;
			entityRowWriter.Record = entity;
			if (entityRowWriter.Record == null)
			{
				throw new ArgumentNullException("NewOrUpdatedContentResponse");
			}
			if (attributes == null)
			{
				throw new ArgumentNullException("Attributes");
			}
			entityRowWriter.Builder = new StringBuilder();
			entityRowWriter.Record.Attributes.ForEach(new System.Action<OrganizationService.KeyValuePair<string, object>>(entityRowWriter.AppendAttribute));
			attributes.ToList<IDynamicsAttribute>().ForEach(new System.Action<IDynamicsAttribute>(entityRowWriter.AppendSelectedAttribute));
			string result;
			if (!string.IsNullOrEmpty(entityRowWriter.Builder.ToString().Trim()))
			{
				result = entityRowWriter.Builder.Insert(0, "<row>").Append("</row>").ToString();
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		/// <summary>
		/// Formats a raw attribute as an element named by its key, and the first matching test
		/// wins. Text in the exact M/d/yyyy h:mm:ss tt pattern of the current culture becomes
		/// yyyy-MM-dd with the time dropped; Guid text gives an element with an id attribute and a
		/// fixed note; OptionSetValue gives its number, Money its amount, EntityReference an empty
		/// element with name, type code and id; anything else its escaped text.
		/// </summary>
		private string FormatAttribute(OrganizationService.KeyValuePair<string, object> attribute)
		{
			if (attribute == null)
			{
				throw new ArgumentNullException("Attribute");
			}
			DateTime dateTime;
			string result;
			if (DateTime.TryParseExact(attribute.Value.ToString(), "M/d/yyyy h:mm:ss tt", CultureInfo.CurrentCulture, DateTimeStyles.None, out dateTime))
			{
				result = string.Format("<{0}>{1}</{0}>", attribute.Key, dateTime.ToString("yyyy-MM-dd"));
			}
			else
			{
				Guid empty;
				// A Guid value, or any value whose text parses as a Guid, is written with the Guid
				// in an id attribute and a fixed message as content.
				if (Dynamics2011Service.TryParseGuid(attribute.Value.ToString(), out empty))
				{
					result = string.Format("<{0} id=\"{1}\">The value does not have a formatted value returned with the retrieve. Using Guid instead</{0}>", attribute.Key, attribute.Value);
				}
				else
				{
					OptionSetValue optionSetValue = attribute.Value as OptionSetValue;
					if (optionSetValue != null)
					{
						result = string.Format("<{0}>{1}</{0}>", attribute.Key, optionSetValue.Value);
					}
					else
					{
						Money money = attribute.Value as Money;
						if (money != null)
						{
							result = string.Format("<{0}>{1}</{0}>", attribute.Key, money.Value);
						}
						else
						{
							EntityReference entityReference = attribute.Value as EntityReference;
							// The type code comes from GetObjectTypeCode, which rebuilds the whole
							// type-code map for each reference formatted.
							if (entityReference != null)
							{
								result = string.Format("<{0} name=\"{1}\" type=\"{2}\" id=\"{3}\" />", new object[]
								{
									attribute.Key,
									SecurityElement.Escape(entityReference.Name),
									this.GetObjectTypeCode(entityReference.LogicalName),
									entityReference.Id
								});
							}
							else
							{
								result = string.Format("<{0}>{1}</{0}>", attribute.Key, SecurityElement.Escape(attribute.Value.ToString()));
							}
						}
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Wraps Guid.TryParse, setting guid to Guid.Empty on failure; any form Guid.TryParse
		/// accepts counts as a Guid.
		/// </summary>
		private static bool TryParseGuid(string text, out Guid guid)
		{
			bool result;
			if (!Guid.TryParse(text, out guid))
			{
				guid = Guid.Empty;
				result = false;
			}
			else
			{
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Formats a selected attribute under the element name from the attribute list rather than
		/// the pair's key. Dates are parsed with DateTime.TryParse, so any date form the current
		/// culture accepts is cut to yyyy-MM-dd, a wider net than the one-argument overload casts.
		/// </summary>
		private string FormatAttribute(OrganizationService.KeyValuePair<string, object> attribute, string elementName)
		{
			DateTime dateTime;
			string result;
			if (DateTime.TryParse(attribute.Value.ToString(), out dateTime))
			{
				result = string.Format("<{0}>{1}</{0}>", elementName, dateTime.ToString("yyyy-MM-dd"));
			}
			else
			{
				Guid empty;
				if (Dynamics2011Service.TryParseGuid(attribute.Value.ToString(), out empty))
				{
					result = string.Format("<{0} id=\"{1}\">The value does not have a formatted value returned with the retrieve. Using Guid instead</{0}>", elementName, attribute.Value);
				}
				else
				{
					EntityReference entityReference = attribute.Value as EntityReference;
					if (entityReference != null)
					{
						// With key ownerid and element name owneridtype, the type code of the
						// reference's logical name is written; any other element name writes the
						// escaped reference name.
						if (string.Format("{0}type", attribute.Key) == elementName)
						{
							result = string.Format("<{0}>{1}</{0}>", elementName, this.GetObjectTypeCode(entityReference.LogicalName));
							return result;
						}
						result = string.Format("<{0}>{1}</{0}>", elementName, SecurityElement.Escape(entityReference.Name));
					}
					else
					{
						OptionSetValue optionSetValue = attribute.Value as OptionSetValue;
						if (optionSetValue != null)
						{
							result = string.Format("<{0}>{1}</{0}>", elementName, optionSetValue.Value);
						}
						else
						{
							Money money = attribute.Value as Money;
							if (money != null)
							{
								result = string.Format("<{0}>{1}</{0}>", elementName, money.Value);
							}
							else
							{
								result = string.Format("<{0}>{1}</{0}>", elementName, SecurityElement.Escape(attribute.Value.ToString()));
							}
						}
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Maps each cached entity's object type code to its logical name, and a code shared by two
		/// entities keeps the last one. The map is rebuilt on every call.
		/// </summary>
		internal Dictionary<int, string> GetObjectTypeCodes()
		{
			Dictionary<int, string> entityNamesByTypeCode = new Dictionary<int, string>();
			using (Dictionary<string, DynamicsConnection.DynamicsEntityMetadata>.ValueCollection.Enumerator enumerator = this.connection._GetEntityMetadata().Values.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DynamicsConnection.DynamicsEntityMetadata entityInfo = enumerator.Current;
					EntityMetadata entityMetadata = (EntityMetadata)entityInfo.entityMetadata;
					entityNamesByTypeCode[entityMetadata.ObjectTypeCode.Value] = entityInfo.Name;
				}
			}
			return entityNamesByTypeCode;
		}

		/// <summary>
		/// Reverse lookup from logical name to type code over a freshly built map; used whenever an
		/// entity reference is formatted.
		/// </summary>
		internal int GetObjectTypeCode(string entityName)
		{
			return ExtensionMethods.GetKeyForValue(this.GetObjectTypeCodes(), entityName);
		}

		/// <summary>
		/// Returns label-to-value pairs for a picklist, status or state attribute; any other
		/// attribute kind gives an empty dictionary. The kind is recognised by substrings of the
		/// metadata's type name. Each option is keyed by its first localized label, so a repeated
		/// label keeps the last value: options labelled Red with values 1 and 2 leave Red mapped to
		/// 2.
		/// </summary>
		public Dictionary<string, int> GetOptionSetValues(string entityName, string attributeName)
		{
			Dictionary<string, int> optionValuesByLabel = new Dictionary<string, int>();
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveAttribute",
				["MetadataId"] = default(Guid),
				["RetrieveAsIfPublished"] = false,
				["EntityLogicalName"] = entityName,
				["LogicalName"] = attributeName
			};
			AttributeMetadata attributeMetadata = (AttributeMetadata)this.organizationClient.Execute(organizationRequest)["AttributeMetadata"];
			OptionMetadata[] options = null;
			if (attributeMetadata.GetType().FullName.Contains("PicklistAttributeMetadata"))
			{
				options = ((PicklistAttributeMetadata)attributeMetadata).OptionSet.Options.ToArray<OptionMetadata>();
			}
			else
			{
				if (attributeMetadata.GetType().FullName.Contains("StatusAttributeMetadata"))
				{
					options = ((StatusAttributeMetadata)attributeMetadata).OptionSet.Options.ToArray<OptionMetadata>();
				}
				else
				{
					if (attributeMetadata.GetType().FullName.Contains("StateAttributeMetadata"))
					{
						options = ((StateAttributeMetadata)attributeMetadata).OptionSet.Options.ToArray<OptionMetadata>();
					}
				}
			}
			if (options != null)
			{
				foreach (OptionMetadata optionMetadata in options)
				{
					optionValuesByLabel[optionMetadata.Label.LocalizedLabels[0].Label] = optionMetadata.Value.Value;
				}
			}
			return optionValuesByLabel;
		}

		/// <summary>
		/// Lists every attribute of the entity, each wrapped in DynamicsAttribute2011, in the order
		/// the RetrieveEntity response gives them.
		/// </summary>
		public ArrayList GetAttributes(string entityName)
		{
			ArrayList attributes = new ArrayList();
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveEntity",
				["RetrieveAsIfPublished"] = false,
				["MetadataId"] = default(Guid),
				["LogicalName"] = entityName,
				["EntityFilters"] = EntityFilters.Attributes
			};
			foreach (AttributeMetadata attributeMetadata in ((EntityMetadata)this.organizationClient.Execute(organizationRequest)["EntityMetadata"]).Attributes)
			{
				attributes.Add(new DynamicsAttribute2011(attributeMetadata));
			}
			return attributes;
		}

		/// <summary>
		/// Fetches entity-level metadata and returns PrimaryIdAttribute from the first result, or
		/// null when no response or no result comes back. Unlike the other metadata requests here,
		/// RetrieveAsIfPublished is true.
		/// </summary>
		public string GetPrimaryIdAttribute(string entityName)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest
			{
				RequestName = "RetrieveEntity",
				["EntityFilters"] = EntityFilters.Entity,
				["LogicalName"] = entityName,
				["RetrieveAsIfPublished"] = true,
				["MetadataId"] = default(Guid)
			};
			OrganizationResponse organizationResponse = this.organizationClient.Execute(organizationRequest);
			if (organizationResponse != null)
			{
				if (organizationResponse.Results.Count > 0)
				{
					return ((EntityMetadata)organizationResponse.Results[0].Value).PrimaryIdAttribute;
				}
			}
			return null;
		}

		/// <summary>
		/// Lists cached entity names filtered by privilege type, and PrivilegeType.None lists them
		/// all. Otherwise an entity is dropped only when it is not custom, not importable, lacks
		/// the privilege and has no generic attribute, so any one of those four keeps it.
		/// </summary>
		public ArrayList GetEntityNames(int privilegeTypeCode)
		{
			ArrayList entityNames = new ArrayList();
			Dictionary<string, DynamicsConnection.DynamicsEntityMetadata> entityMetadataByName = this.connection._GetEntityMetadata();
			PrivilegeType privilegeType = (PrivilegeType)privilegeTypeCode;
			foreach (DynamicsConnection.DynamicsEntityMetadata entityInfo in entityMetadataByName.Values)
			{
				EntityMetadata entityMetadata = (EntityMetadata)entityInfo.entityMetadata;
				if (privilegeType != PrivilegeType.None)
				{
					// A null IsCustomEntity counts as not custom. The checks short-circuit, so
					// HasPrivilege and _HaveGenericAttribute run only for non-custom,
					// non-importable entities.
					if ((entityMetadata.IsCustomEntity == null || !entityMetadata.IsCustomEntity.Value) && !entityMetadata.IsImportable.Value && !this.HasPrivilege(entityMetadata.Privileges, privilegeType) && !this.connection._HaveGenericAttribute(entityInfo.Name))
					{
						continue;
					}
				}
				entityNames.Add(entityInfo.Name);
			}
			return entityNames;
		}

		/// <summary>
		/// Builds the same type-code-to-name map as GetObjectTypeCodes, rebuilt on every call.
		/// </summary>
		internal Dictionary<int, string> GetEntityTypeCodes()
		{
			Dictionary<int, string> entityNamesByTypeCode = new Dictionary<int, string>();
			using (Dictionary<string, DynamicsConnection.DynamicsEntityMetadata>.ValueCollection.Enumerator enumerator = this.connection._GetEntityMetadata().Values.GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					DynamicsConnection.DynamicsEntityMetadata entityInfo = enumerator.Current;
					EntityMetadata entityMetadata = (EntityMetadata)entityInfo.entityMetadata;
					entityNamesByTypeCode[entityMetadata.ObjectTypeCode.Value] = entityInfo.Name;
				}
			}
			return entityNamesByTypeCode;
		}

		/// <summary>
		/// Friendly names in the order discovery returned them; organizations must have been filled
		/// by Connect.
		/// </summary>
		public string[] GetOrganizationNames()
		{
			ArrayList organizationNames = new ArrayList();
			foreach (OrganizationDetail organizationDetail in this.organizations)
			{
				organizationNames.Add(organizationDetail.FriendlyName);
			}
			return (string[])organizationNames.ToArray(typeof(string));
		}

		/// <summary>
		/// Returns one of the two client objects, which is null before Connect or, for CrmService,
		/// when no organization name was set. Any other service type throws.
		/// </summary>
		public object GetService(DynamicsConnection.ServiceTypeEnum serviceType)
		{
			DynamicsConnection.ServiceTypeEnum serviceTypeEnum = serviceType;
			object result;
			if (serviceTypeEnum != DynamicsConnection.ServiceTypeEnum.CrmService)
			{
				if (serviceTypeEnum != DynamicsConnection.ServiceTypeEnum.DiscoveryService)
				{
					throw new System.Exception("Unable to find the service type");
				}
				result = this.discoveryClient;
			}
			else
			{
				result = this.organizationClient;
			}
			return result;
		}

		/// <summary>
		/// Unbatched counterpart of CreateUpsertAction: sends the Upsert when more than one
		/// attribute is present, then sends each special-attribute request on its own in
		/// SpecialAttributes order. The Guid returned is the input key, not a value from the
		/// response, and the special requests run even when the Upsert was skipped.
		/// </summary>
		public Guid UpsertEntity(IDynamicsEntity entity, bool bypassPlugins)
		{
			DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
			object entityPropertyValue = entity.GetEntityPropertyValue(entityInfo.PrimaryKey);
			if (entityPropertyValue == null)
			{
				throw new System.Exception(string.Format(PropertyNotFoundMessage, entityInfo.PrimaryKey));
			}
			Guid result = new Guid(entityPropertyValue.ToString());
			Entity crmEntity = (Entity)entity.CreateEntityWithProperties(string.Empty);
			this.FixReferenceLogicalNames(crmEntity);
			if (crmEntity.Attributes.Count > 1)
			{
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "Upsert"
				};
				organizationRequest["Target"] = crmEntity;
				if (bypassPlugins)
				{
					organizationRequest["BypassCustomPluginExecution"] = false;
				}
				this.organizationClient.Execute(organizationRequest);
			}
			foreach (string attributeName in Dynamics2011Service.SpecialAttributes)
			{
				OrganizationRequest specialAttributeRequest = this.CreateSpecialAttributeRequest(attributeName, entity, result);
				if (specialAttributeRequest != null)
				{
					this.organizationClient.Execute(specialAttributeRequest);
				}
			}
			return result;
		}

		/// <summary>
		/// Maps a special attribute name to its builder: statecode to CreateStateRequest,
		/// activitytypecode to CreateOwnerAssignRequest, addresstypecode to
		/// CreateSecondaryAssignRequest, customertypecode to CreateDynamicEntityStateRequest,
		/// attachedfiles to CreateAssignRequest. Other names give null, and each builder also
		/// returns null when it has nothing to send, which callers take as no request.
		/// </summary>
		private OrganizationRequest CreateSpecialAttributeRequest(string attributeName, IDynamicsEntity entity, Guid id)
		{
			OrganizationRequest result;
			if (!(attributeName == "statecode"))
			{
				if (!(attributeName == "activitytypecode"))
				{
					if (!(attributeName == "addresstypecode"))
					{
						if (!(attributeName == "customertypecode"))
						{
							if (!(attributeName == "attachedfiles"))
							{
								result = null;
							}
							else
							{
								result = this.CreateAssignRequest(entity, id);
							}
						}
						else
						{
							result = this.CreateDynamicEntityStateRequest(entity, id);
						}
					}
					else
					{
						result = this.CreateSecondaryAssignRequest(entity, id);
					}
				}
				else
				{
					result = this.CreateOwnerAssignRequest(entity, id);
				}
			}
			else
			{
				result = this.CreateStateRequest(entity, id);
			}
			return result;
		}

		/// <summary>
		/// Builds SetState for customertypecode: EntityId is the record id, State the attribute
		/// parsed as Guid, and DynamicEntity a systemuser reference with that same id. Null when
		/// the entity has no customertypecode.
		/// </summary>
		private OrganizationRequest CreateDynamicEntityStateRequest(IDynamicsEntity entity, Guid id)
		{
			object entityPropertyValue = entity.GetEntityPropertyValue("customertypecode");
			OrganizationRequest result;
			if (entityPropertyValue == null)
			{
				result = null;
			}
			else
			{
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "SetState",
					["EntityId"] = id
				};
				organizationRequest["State"] = new Guid(entityPropertyValue.ToString());
				EntityReference entityReference = new EntityReference
				{
					LogicalName = "systemuser",
					Id = id
				};
				organizationRequest["DynamicEntity"] = entityReference;
				result = organizationRequest;
			}
			return result;
		}

		/// <summary>
		/// Builds the contact state change with the contact as EntityMoniker and the given status.
		/// State 0 or 2 gives SetState, 1 gives Activate, and any other state throws; no State
		/// parameter is added.
		/// </summary>
		private OrganizationRequest CreateContactStateRequest(Guid id, int state, int status)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest();
			Entity entity = new Entity
			{
				LogicalName = "contact",
				Id = id
			};
			organizationRequest["EntityMoniker"] = entity;
			OptionSetValue optionSetValue = new OptionSetValue
			{
				Value = status
			};
			organizationRequest["Status"] = optionSetValue;
			switch (state)
			{
			case 0:
				organizationRequest.RequestName = "SetState";
				return organizationRequest;
			case 1:
				organizationRequest.RequestName = "Activate";
				return organizationRequest;
			case 2:
				organizationRequest.RequestName = "SetState";
				return organizationRequest;
			default:
				throw new System.Exception("Unable to find State");
			}
		}

		/// <summary>
		/// Builds an assignment from activitytypecode, whose value is the assignee's Guid. An
		/// ownertypecode of 8, or none at all, makes the assignee a systemuser; any other value,
		/// such as 9, makes it a team. The target is this record under its own entity name.
		/// </summary>
		private OrganizationRequest CreateOwnerAssignRequest(IDynamicsEntity entity, Guid id)
		{
			object entityPropertyValue = entity.GetEntityPropertyValue("activitytypecode");
			OrganizationRequest result;
			if (entityPropertyValue == null)
			{
				result = null;
			}
			else
			{
				object ownerTypeCode = entity.GetEntityPropertyValue("ownertypecode");
				if (ownerTypeCode == null)
				{
					ownerTypeCode = 8;
				}
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "AssignRequest"
				};
				EntityReference assigneeReference = new EntityReference
				{
					LogicalName = ((Convert.ToInt32(ownerTypeCode) == 8) ? "systemuser" : "team"),
					Id = new Guid(entityPropertyValue.ToString())
				};
				organizationRequest["Assignee"] = assigneeReference;
				EntityReference targetReference = new EntityReference
				{
					LogicalName = entity.Name,
					Id = id
				};
				organizationRequest["Target"] = targetReference;
				result = organizationRequest;
			}
			return result;
		}

		/// <summary>
		/// Builds an assignment with the record id as a bare Guid Target and the attachedfiles
		/// value, parsed as Guid, as Assignee; null when attachedfiles is absent.
		/// </summary>
		private OrganizationRequest CreateAssignRequest(IDynamicsEntity entity, Guid id)
		{
			object entityPropertyValue = entity.GetEntityPropertyValue("attachedfiles");
			OrganizationRequest result;
			if (entityPropertyValue == null)
			{
				result = null;
			}
			else
			{
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "AssignRequest",
					["Target"] = id
				};
				organizationRequest["Assignee"] = new Guid(entityPropertyValue.ToString());
				result = organizationRequest;
			}
			return result;
		}

		/// <summary>
		/// Like CreateAssignRequest but reads addresstypecode, and the record id goes under
		/// EntityId instead of Target.
		/// </summary>
		private OrganizationRequest CreateSecondaryAssignRequest(IDynamicsEntity entity, Guid id)
		{
			object entityPropertyValue = entity.GetEntityPropertyValue("addresstypecode");
			OrganizationRequest result;
			if (entityPropertyValue == null)
			{
				result = null;
			}
			else
			{
				OrganizationRequest organizationRequest = new OrganizationRequest
				{
					RequestName = "AssignRequest",
					["EntityId"] = id
				};
				organizationRequest["Assignee"] = new Guid(entityPropertyValue.ToString());
				result = organizationRequest;
			}
			return result;
		}

		/// <summary>
		/// Maps an account state to a request: 0 or 1 give SetState with EntityMoniker, State and
		/// Status; 2 gives DeactivateAccount and 3 ActivateAccount, each with the account as Target
		/// plus the status; 4 gives BulkClose carrying the id as IncidentResolutions and the
		/// columns incidentid and title. Any other state returns a request with no name or
		/// parameters set, which is not null, so callers still send it.
		/// </summary>
		private OrganizationRequest CreateAccountStateRequest(Guid id, int state, int status)
		{
			OrganizationRequest organizationRequest = new OrganizationRequest();
			switch (state)
			{
			case 0:
			case 1:
			{
				organizationRequest.RequestName = "SetState";
				EntityReference entityReference = new EntityReference
				{
					LogicalName = "account",
					Id = id
				};
				organizationRequest["EntityMoniker"] = entityReference;
				OptionSetValue stateValue = new OptionSetValue
				{
					Value = state
				};
				organizationRequest["State"] = stateValue;
				OptionSetValue statusValue = new OptionSetValue
				{
					Value = status
				};
				organizationRequest["Status"] = statusValue;
				return organizationRequest;
			}
			case 2:
			{
				organizationRequest.RequestName = "DeactivateAccount";
				Entity entity = new Entity
				{
					LogicalName = "account",
					Id = id
				};
				organizationRequest["Target"] = entity;
				OptionSetValue statusValue = new OptionSetValue
				{
					Value = status
				};
				organizationRequest["Status"] = statusValue;
				return organizationRequest;
			}
			case 3:
			{
				organizationRequest.RequestName = "ActivateAccount";
				Entity entity = new Entity
				{
					LogicalName = "account",
					Id = id
				};
				organizationRequest["Target"] = entity;
				OptionSetValue statusValue = new OptionSetValue
				{
					Value = status
				};
				organizationRequest["Status"] = statusValue;
				return organizationRequest;
			}
			case 4:
			{
				organizationRequest.RequestName = "BulkClose";
				organizationRequest["IncidentResolutions"] = id;
				ColumnSet columnSet = new ColumnSet();
				columnSet.Columns = new string[]
				{
					"incidentid",
					"title"
				};
				organizationRequest["CommonAttributes"] = columnSet;
				return organizationRequest;
			}
			default:
				return organizationRequest;
			}
		}

		/// <summary>
		/// Builds the statecode follow-up. The raw statecode is mapped through
		/// GetOptionSetName_Crm2011 and a null result means no request; statuscode defaults to -1
		/// when missing. Contacts and accounts use their own builders, a systemuser going to state
		/// 1 gets SetActiveDirectoryStatus, and any other case gets a plain SetState with the
		/// converted state and status.
		/// </summary>
		private OrganizationRequest CreateStateRequest(IDynamicsEntity entity, Guid id)
		{
			object stateCode = this.connection.GetOptionSetName_Crm2011(entity.Name, "statecode", entity.GetEntityPropertyValue("statecode"));
			OrganizationRequest result;
			if (stateCode == null)
			{
				result = null;
			}
			else
			{
				object entityPropertyValue = entity.GetEntityPropertyValue("statuscode");
				if (entityPropertyValue == null)
				{
					entityPropertyValue = -1;
				}
				// Entity names are compared case-insensitively here, unlike the exact-match
				// special-entity checks.
				if (entity.Name.Equals("contact", System.StringComparison.OrdinalIgnoreCase))
				{
					result = this.CreateContactStateRequest(id, Convert.ToInt32(stateCode), Convert.ToInt32(entityPropertyValue));
				}
				else
				{
					if (entity.Name.Equals("account", System.StringComparison.OrdinalIgnoreCase))
					{
						result = this.CreateAccountStateRequest(id, Convert.ToInt32(stateCode), Convert.ToInt32(entityPropertyValue));
					}
					else
					{
						// The (int) cast unboxes, so this branch needs GetOptionSetName_Crm2011 to
						// have returned a boxed int; thanks to the short-circuit it is reached
						// only for systemuser.
						if (entity.Name.Equals("systemuser", System.StringComparison.OrdinalIgnoreCase) && (int)stateCode == 1)
						{
							result = Dynamics2011Service.CreateUserStatusRequest(id, Convert.ToInt32(entityPropertyValue));
						}
						else
						{
							OrganizationRequest organizationRequest = new OrganizationRequest
							{
								RequestName = "SetState"
							};
							EntityReference entityReference = new EntityReference
							{
								LogicalName = entity.Name,
								Id = id
							};
							organizationRequest["EntityMoniker"] = entityReference;
							OptionSetValue stateValue = new OptionSetValue
							{
								Value = Convert.ToInt32(stateCode)
							};
							organizationRequest["State"] = stateValue;
							OptionSetValue statusValue = new OptionSetValue
							{
								Value = Convert.ToInt32(entityPropertyValue)
							};
							organizationRequest["Status"] = statusValue;
							result = organizationRequest;
						}
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Builds SetActiveDirectoryStatus with the status as an option value and the user as a
		/// systemuser entity.
		/// </summary>
		private static OrganizationRequest CreateUserStatusRequest(Guid id, int status)
		{
			string requestName = "SetActiveDirectoryStatus";
			OrganizationRequest organizationRequest = new OrganizationRequest();
			organizationRequest.RequestName = requestName;
			OptionSetValue optionSetValue = new OptionSetValue
			{
				Value = status
			};
			organizationRequest["Status"] = optionSetValue;
			Entity entity = new Entity
			{
				LogicalName = "systemuser",
				Id = id
			};
			organizationRequest["User"] = entity;
			return organizationRequest;
		}

		/// <summary>
		/// Chooses the batch action for a record: a null value under entity.PrimaryKey means new
		/// and gives an insert action tagged Start, otherwise an upsert action. updateDuplicates is
		/// passed on as bypassPlugins, and either path can return null when nothing would be sent.
		/// </summary>
		public ExecuteMultipleAction CreateWriteAction(IDynamicsEntity entity, bool updateDuplicates)
		{
			bool isNew = true;
			if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
			{
				isNew = false;
			}
			ExecuteMultipleAction result;
			if (isNew)
			{
				ExecuteMultipleAction executeMultipleAction = this.CreateInsertAction(entity, updateDuplicates, entity.PrimaryKey);
				if (executeMultipleAction != null)
				{
					executeMultipleAction.Entity = entity;
					executeMultipleAction.Action = "Start";
				}
				result = executeMultipleAction;
			}
			else
			{
				result = this.CreateUpsertAction(entity, updateDuplicates);
			}
			return result;
		}

		/// <summary>
		/// Unbatched write. New records are inserted; when that throws with updateDuplicates true
		/// and a message containing "unique" (case-sensitive here, and "duplicate" is not checked),
		/// the existing record's key is put on a clone and the clone is upserted. Every other
		/// insert failure is rethrown unchanged, and existing records go straight to UpsertEntity.
		/// </summary>
		public Guid WriteEntity(IDynamicsEntity entity, bool updateDuplicates)
		{
			Guid empty = Guid.Empty;
			bool isNew = true;
			if (entity.GetEntityPropertyValue(entity.PrimaryKey) != null)
			{
				isNew = false;
			}
			if (isNew)
			{
				try
				{
					empty = this.InsertEntity(entity, updateDuplicates, entity.PrimaryKey);
				}
				catch (System.Exception ex)
				{
					if (!updateDuplicates)
					{
						throw;
					}
					if (!ex.Message.Contains("unique"))
					{
						throw;
					}
					Entity existingEntity = this.RetrieveExistingEntity(entity);
					DynamicsConnection.DynamicsEntityMetadata entityInfo = this.connection._GetEntityMetadata()[entity.Name];
					Guid guid = (Guid)this.FindAttributeValue(existingEntity.Attributes, entityInfo.PrimaryKey);
					IDynamicsEntity dynamicsEntity = entity.Clone();
					int index = dynamicsEntity.AddEntityProperty(entityInfo.PrimaryKey, 15, string.Empty);
					dynamicsEntity.SetEntityPropertyValue(index, guid);
					return this.UpsertEntity(dynamicsEntity, updateDuplicates);
				}
			}
			else
			{
				empty = this.UpsertEntity(entity, updateDuplicates);
			}
			return empty;
		}

		/// <summary>
		/// True when attributeName is the key of a special entity: accountid, productid or
		/// systemuserid. Both names match case-insensitively, so ("Account", "AccountId") is true;
		/// any other entity gives false. The table is rebuilt on each call.
		/// </summary>
		public static bool IsSpecialKeyAttribute(string entityName, string attributeName)
		{
			Hashtable keyAttributesByEntity = new Hashtable();
			keyAttributesByEntity["account"] = new string[]
			{
				"accountid"
			};
			keyAttributesByEntity["product"] = new string[]
			{
				"productid"
			};
			keyAttributesByEntity["systemuser"] = new string[]
			{
				"systemuserid"
			};
			entityName = entityName.ToLower();
			bool result;
			if (!keyAttributesByEntity.Contains(entityName))
			{
				result = false;
			}
			else
			{
				string[] keyAttributes = (string[])keyAttributesByEntity[entityName];
				result = Array.Exists<string>(keyAttributes, (string name) => name.Equals(attributeName, System.StringComparison.OrdinalIgnoreCase));
			}
			return result;
		}

		/// <summary>
		/// True for a special attribute name on an entity that is not itself special. The attribute
		/// is lowercased before the lookup but the entity name matches exactly, so ("contact",
		/// "StateCode") is true, ("account", "statecode") is false and ("Account", "statecode") is
		/// true.
		/// </summary>
		public static bool IsSpecialAttribute(string entityName, string attributeName)
		{
			bool result;
			if (Dynamics2011Service.SpecialEntities.Contains(entityName))
			{
				result = false;
			}
			else
			{
				result = Dynamics2011Service.SpecialAttributes.Contains(attributeName.ToLower());
			}
			return result;
		}

		/// <summary>
		/// statecode is ignored for every entity. Otherwise the lowercased entity name is looked up
		/// in a one-entry table whose name list includes "_type", with the attribute matched
		/// case-insensitively; entities outside the table ignore nothing else.
		/// </summary>
		public static bool IsIgnoredAttribute(string entityName, string attributeName)
		{
			Hashtable ignoredAttributesByEntity = new Hashtable();
			ignoredAttributesByEntity[cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(55069)] = new string[]
			{
				cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(55088),
				cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(55115),
				cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(55144),
				"_type",
				cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(55157)
			};
			entityName = entityName.ToLower();
			bool result;
			if (attributeName.Equals("statecode", System.StringComparison.OrdinalIgnoreCase))
			{
				result = true;
			}
			else
			{
				if (!ignoredAttributesByEntity.Contains(entityName))
				{
					result = false;
				}
				else
				{
					string[] ignoredAttributes = (string[])ignoredAttributesByEntity[entityName];
					result = Array.Exists<string>(ignoredAttributes, (string name) => name.Equals(attributeName, System.StringComparison.OrdinalIgnoreCase));
				}
			}
			return result;
		}

		/// <summary>
		/// Predicate for GetSelectedOrganization, comparing friendly names case-insensitively with
		/// the configured organization name.
		/// </summary>
		private bool IsSelectedOrganization(OrganizationDetail organization)
		{
			return organization.FriendlyName.Equals(this.connection.OrganizationName, System.StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Holds the builder and owner for the ForEach delegate in FormatChanges; both must be set
		/// before AppendChange runs, and rows are appended in the order the changes arrive.
		/// </summary>
		private sealed class ChangeWriter
		{
			internal void AppendChange(IChangedItem changedItem)
			{
				this.Builder.Append(this.Owner.FormatChangedItem(changedItem));
			}

			public StringBuilder Builder;

			public Dynamics2011Service Owner;
		}

		/// <summary>
		/// Delegate target for FormatChangedItem that appends each attribute through the
		/// one-argument FormatAttribute.
		/// </summary>
		private sealed class ChangedItemWriter
		{
			internal void AppendAttribute(OrganizationService.KeyValuePair<string, object> attribute)
			{
				this.Builder.Append(this.Owner.FormatAttribute(attribute));
			}

			public StringBuilder Builder;

			public Dynamics2011Service Owner;
		}

		/// <summary>
		/// Carries the selected attributes into FormatEntity for each record of a FormatEntities
		/// call.
		/// </summary>
		private sealed class EntityListWriter
		{
			internal void AppendEntity(Entity entity)
			{
				this.Builder.Append(this.Owner.FormatEntity(entity, this.Attributes));
			}

			public StringBuilder Builder;

			public IDynamicsAttribute[] Attributes;

			public Dynamics2011Service Owner;
		}

		/// <summary>
		/// Per-record state for FormatEntity: AppendAttribute writes raw pairs and
		/// AppendSelectedAttribute writes the listed attributes under their own names.
		/// </summary>
		private sealed class EntityRowWriter
		{
			internal void AppendAttribute(OrganizationService.KeyValuePair<string, object> attribute)
			{
				this.Builder.Append(this.Owner.FormatAttribute(attribute));
			}

			/// <summary>
			/// Writes one listed attribute for Record: it finds the raw pair whose key equals the
			/// metadata's AttributeOf, swaps in a formatted value with the same key when one
			/// exists, and formats the pair under attribute.Name. Metadata that is not
			/// AttributeMetadata, string attributes with YomiOf set, and attributes with no
			/// matching pair write nothing.
			/// </summary>
			internal void AppendSelectedAttribute(IDynamicsAttribute attribute)
			{
				Dynamics2011Service.AttributeMatcher attributeMatcher = new Dynamics2011Service.AttributeMatcher();
				attributeMatcher.Metadata = attribute.AttributeMetadata as AttributeMetadata;
				if (attributeMatcher.Metadata == null)
				{
					return;
				}
				StringAttributeMetadata stringAttributeMetadata = attribute.AttributeMetadata as StringAttributeMetadata;
				if (stringAttributeMetadata != null)
				{
					if (!string.IsNullOrEmpty(stringAttributeMetadata.YomiOf))
					{
						return;
					}
				}
				OrganizationService.KeyValuePair<string, object> keyValuePair = this.Record.Attributes.FirstOrDefault(new Func<OrganizationService.KeyValuePair<string, object>, bool>(attributeMatcher.MatchesAttribute));
				if (keyValuePair == null)
				{
					return;
				}
				// The formatted value replaces the pair's value inside Record itself, so later
				// readers of Record see the string; a null formatted value leaves the raw value in
				// place.
				OrganizationService.KeyValuePair<string, string> keyValuePair2 = this.Record.FormattedValues.FirstOrDefault(new Func<OrganizationService.KeyValuePair<string, string>, bool>(attributeMatcher.MatchesFormattedValue));
				if (keyValuePair2 != null)
				{
					if (keyValuePair2.Value != null)
					{
						keyValuePair.Key = keyValuePair2.Key;
						keyValuePair.Value = keyValuePair2.Value;
					}
				}
				StringBuilder value = this.Builder.Append(this.Owner.FormatAttribute(keyValuePair, attribute.Name));
			}

			public StringBuilder Builder;

			public Entity Record;

			public Dynamics2011Service Owner;
		}

		/// <summary>
		/// Predicates matching record attributes and formatted values against Metadata.AttributeOf
		/// with an exact, case-sensitive comparison; Metadata must be set first.
		/// </summary>
		private sealed class AttributeMatcher
		{
			internal bool MatchesAttribute(OrganizationService.KeyValuePair<string, object> attribute)
			{
				return attribute.Key == this.Metadata.AttributeOf;
			}

			internal bool MatchesFormattedValue(OrganizationService.KeyValuePair<string, string> formattedValue)
			{
				return formattedValue.Key == this.Metadata.AttributeOf;
			}

			public AttributeMetadata Metadata;
		}
	}
}
