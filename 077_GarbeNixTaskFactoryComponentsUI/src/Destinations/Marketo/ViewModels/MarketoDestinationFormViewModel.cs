/*
 * Backs the editor dialog of a data flow destination component that writes rows to a Marketo
 * object over REST. The constructor loads the stored settings and column mappings from the
 * component's custom properties, its first input and its runtime connection "MarketoConnection".
 * Picking a destination object writes its describe settings into the metadata, then has the
 * design-time component instance reinitialize its external columns, and maps upstream columns to
 * them by name. Changing Action or DeleteBy re-filters which external columns can be mapped. Save
 * validates, sets each input column's usage from the mappings, writes every setting back and
 * raises RequestClose.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.Models;
using GarbeNix.TaskFactory.Components.UI.Models;
using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.ViewModels
{
    public class MarketoDestinationFormViewModel : SocialSourceBaseViewModel
    {
        /// <summary>
        /// Live component metadata that the dialog reads at construction and writes back into;
        /// choosing a destination object or refreshing writes some custom properties at once, while
        /// the rest are written only by Save.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Backing field for the selected object; LoadProperties assigns it directly, so loading
        /// never runs the DestinationObject setter, which would rewrite properties and reinitialize
        /// the component's metadata.
        /// </summary>
        private DestinationObject _destinationObject;
        /// <summary>
        /// Design-time instance created once from the metadata; it reinitializes metadata between
        /// AcquireConnections and ReleaseConnections and sets each input column's usage when
        /// columns are mapped by name and on Save.
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Loaded from "Round Trip Pause In Seconds" with a default of 0, and written back only by
        /// Save.
        /// </summary>
        private int _roundTripPauseInSeconds;

        /// <summary>
        /// Occurs when [request close].
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Initializes a new instance of the <see cref="MarketoDestinationFormViewModel" /> class.
        /// </summary>
        /// <param name="metaData">The meta data.</param>
        /// <param name="serviceProvider">The service provider.</param>
        /// <param name="dialogService">The dialog service.</param>
        /// <param name="connections">The connections.</param>
        /// <exception cref="System.ArgumentNullException">
        /// metaData
        /// or
        /// serviceProvider
        /// or
        /// dialogService
        /// or
        /// connections
        /// </exception>
        public MarketoDestinationFormViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider,
            ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections)
        {
            // Each dependency is checked before any use, so a null argument fails here rather than
            // partway through loading.
            if (metaData == null) throw new ArgumentNullException("metaData");
            if (serviceProvider == null) throw new ArgumentNullException("serviceProvider");
            if (dialogService == null) throw new ArgumentNullException("dialogService");
            if (connections == null) throw new ArgumentNullException("connections");

            _metaData = metaData;
            _dialogService = dialogService;
            _serviceProvider = serviceProvider;

            // The connection list must exist before LoadProperties runs, because LoadProperties
            // picks the selected connection manager from it by ID.
            _internalConnections = BuildConnectionManagersCollection(connections, "MarketoConnectionManagerTF");

            GetDestinationObjectsCommand = new RelayCommand(GetDestinationObjects);
            SaveCommand = new RelayCommand(Save);
            ViewApiDocumentCommand = new RelayCommand<string>(ViewApiDocument);
            // Refresh can run only once an object is selected, since RefreshMetadata reads
            // DestinationObject's name and describe settings without a null check.
            RefreshMetadataCommand = new RelayCommand(RefreshMetadata, () => DestinationObject != null);
            // Built once from the first input's virtual columns; it is not rebuilt when upstream
            // columns change while the dialog is open.
            _virtualInputColumns = GetVirtualInputColumns(metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection);
            _designTimeComponent = metaData.Instantiate();
            // The first input's stored row disposition becomes the initial error handling choice;
            // Save writes the chosen value back to the same input.
            _errorHandlingDisposition = _metaData.InputCollection[0].ErrorRowDisposition;
            // LoadProperties must run before the mappings are built, because
            // CreateColumnMappingsFromMetadata returns an empty list while DestinationObject is
            // null and filters on the Action and DeleteBy it loads.
            LoadProperties();
            _externalColumnMappings = new ObservableCollection<ExternalColumnMapping>(CreateColumnMappingsFromMetadata(metaData));
        }

        private IList<VirtualInputColumn> GetVirtualInputColumns(IDTSVirtualInputColumnCollection100 virtualInputColumns)
        {
            // Wraps every upstream virtual column and sorts them by the wrapper's own ordering.
            var virtualFieldList = virtualInputColumns.OfType<IDTSVirtualInputColumn100>().Select(x => new VirtualInputColumn(x)).ToList();

            virtualFieldList.Sort();

            // The "<ignore>" entry with LineageID 0 heads the list; Validate and Save treat an
            // InputColumnID of 0 as unmapped, so choosing it clears a mapping.
            virtualFieldList.Insert(0, new VirtualInputColumn
            {
                LineageID = 0,
                Name = "<ignore>"
            });

            return virtualFieldList;
        }

        /// <summary>
        /// Builds one mapping per external metadata column that the current object, Action and
        /// DeleteBy allow, paired with the input column already linked to it. Columns are filtered
        /// on the "Is Id Field", "Is Updateable" and "Is Dedupe Field" custom properties, each
        /// taken as false when absent.
        /// </summary>
        private List<ExternalColumnMapping> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            var mappings = new List<ExternalColumnMapping>();

            if (DestinationObject == null) return mappings;

            try
            {
                var input = metaData.InputCollection[0];

                foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
                {
                    // For "lead", delete shows only id columns, and every other action shows only
                    // updateable columns; DeleteBy is not consulted.
                    if (DestinationObject.ObjectName == "lead")
                    {
                        if (Action== "delete" && !MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection,"Is Id Field",false)) continue;
                        if (Action != "delete" && !MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Is Updateable", false)) continue;
                    }
                    else
                    {
                        if (Action == "delete")
                        {
                            // Any DeleteBy other than "idField", including an empty one, falls
                            // through to the dedupe-field branch.
                            if(DeleteBy == "idField")
                            {
                                if (!MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Is Id Field", false)) continue;
                            }
                            else
                            {
                                if (!MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Is Dedupe Field", false)) continue;
                            }
                        }
                        else
                        {
                            bool isUpdateable = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection,"Is Updateable", false);
                            bool isDedupe = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection,"Is Dedupe Field", false);

                            // Contains matches any action whose name includes "create", so for
                            // "createOrUpdate" a column that is a dedupe field but not updateable
                            // is still offered, while an action without "create" drops it.
                            if (Action.Contains("create"))
                            {
                                if (!isUpdateable && !isDedupe) continue;
                            }
                            else
                            {
                                if (!isUpdateable) continue;
                            }
                        }
                    }

                    // Links an input column to this external column through its
                    // ExternalMetadataColumnID; when none is linked, the mapping keeps an
                    // InputColumnID of 0 and shows as unmapped.
                    var inputColumn = input.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == column.ID);

                    var mapping = new ExternalColumnMapping { ExternalColumnID = column.ID, ExternalColumnName = column.Name };

                    if (inputColumn != null)
                    {
                        mapping.InputColumnName = inputColumn.Name;
                        // The lineage ID, not the input column's own ID, is stored, because Save
                        // passes InputColumnID to SetUsageType as a virtual column lineage ID.
                        mapping.InputColumnID = inputColumn.LineageID;
                    }

                    mappings.Add(mapping);
                }
            }
            catch (Exception exception)
            {
                // On failure the mappings collected so far are still returned, so the grid can
                // show a partial list after the message.
                _dialogService.ShowMessage(exception.Message, "Could to get metadata");
            }

            return mappings;
        }

        private void LoadProperties()
        {
            // An empty "Destination Object" means nothing was saved; the object, action,
            // parameters and action list then stay unset, and only the endpoint, batch size, pause
            // and connection are loaded.
            var destinationObjectName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Destination Object", string.Empty);

            if (!string.IsNullOrEmpty(destinationObjectName))
            {
                // Built-in objects are rebuilt from their fixed definitions. Any other saved name
                // is treated as a custom object and rebuilt from its name and the stored describe
                // properties, with no help URL.
                var opportunityPropertiesToRetrieve = GetDefaultDestinationObjects().FirstOrDefault(x => x.ObjectName == destinationObjectName);

                // For a custom object the endpoint and delete URLs are rebuilt from its name,
                // while the describe endpoint and its root JSON path come from the stored
                // properties, and the help URL is left empty.
                if (opportunityPropertiesToRetrieve == null)
                {
                    opportunityPropertiesToRetrieve = new DestinationObject(
                        destinationObjectName,
                        string.Format(CultureInfo.InvariantCulture,
                            "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects/{0}.json",
                            destinationObjectName),
                        MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection,
                            "Destination Object Describe Endpoint", string.Empty),
                        string.Empty,
                        MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection,
                            "Destination Object Describe Endpoint Root Json Path", string.Empty),
                            string.Format(CultureInfo.InvariantCulture,
                                "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects/{0}/delete.json",
                                destinationObjectName));
                }

                if (opportunityPropertiesToRetrieve != null)
                {
                    // The list holds only the saved object, so GetDestinationObjects still queries
                    // the server the first time it runs, since the count is not above one.
                    _destinationObjects = new ObservableCollection<DestinationObject> { opportunityPropertiesToRetrieve };
                    _destinationObject = opportunityPropertiesToRetrieve;
                    // Action and DeleteBy are written to their fields, bypassing the setters; the
                    // Action setter's UpdateSelectedAction reads ExternalColumnMappings, which is
                    // still null at this point in the constructor.
                    _action = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Action", string.Empty);
                    _deleteBy = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "DeleteBy", string.Empty);
                    _actions = new ObservableCollection<ListItem>(_destinationObject.GetActionsBasedOnObject());

                    var parameterCollection =
                        MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection,
                            "Destination Object Parameters", string.Empty);

                    if (!string.IsNullOrEmpty(parameterCollection))
                    {
                        // The stored parameter values are kept as saved; only their descriptions
                        // are refreshed below.
                        _parameters = new ObservableCollection<EndpointParameterWithValue>(ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(parameterCollection));

                        // Current parameter definitions for the loaded action, matched to the
                        // saved values by name. A saved parameter with no current match keeps its
                        // old description, and a current parameter missing from the saved list is
                        // not added.
                        var allOrUpdatedParameters = _destinationObject.GetEndPointParametersForObject(_action);

                        foreach (var param in _parameters)
                        {
                            var foundParam = allOrUpdatedParameters.FirstOrDefault(x => x.Name == param.Name);

                            if (foundParam != null)
                            {
                                param.Description = foundParam.Description;
                            }
                        }
                    }
                    else
                    {
                        // With nothing stored the collection is empty, not null, so
                        // required-parameter validation has a collection to walk.
                        _parameters = new ObservableCollection<EndpointParameterWithValue>();
                    }
                }
            }

            // The saved endpoint is used as stored, with its REST id already in place from when it
            // was chosen.
            _destinationObjectEndPoint = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Destination Object Endpoint", string.Empty);
            // A missing batch size defaults to 300, the highest value Validate accepts.
            _batchSize = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Batch Size", 300);
            _roundTripPauseInSeconds = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Round Trip Pause In Seconds", 0);

            var runtimeConnection = _metaData.RuntimeConnectionCollection["MarketoConnection"];
            var connectionManagerId = runtimeConnection == null ? string.Empty : runtimeConnection.ConnectionManagerID;

            if (!string.IsNullOrEmpty(connectionManagerId))
            {
                // Stays null when the stored connection ID matches no entry in the list, leaving
                // the user to choose again.
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }
        }

        private void GetDestinationObjects()
        {
            // Fetches only while the list is missing or holds at most the single object restored
            // by LoadProperties. After a successful fetch the list has the two built-in objects
            // plus any custom ones, so later invocations skip the server; a fetch that returns an
            // empty list is tried again next time.
            if (_destinationObjects == null || _destinationObjects.Count <= 1)
            {
                DestinationObjects = new ObservableCollection<DestinationObject>(GetDestinationObjectsFromServer());
            }
        }

        /// <summary>
        /// Built-in objects with fixed URLs. Lead reads its describe fields from "result" and posts
        /// deletes to its main endpoint; opportunity reads "result[0].fields" and has a separate
        /// delete.json endpoint.
        /// </summary>
        private static List<DestinationObject> GetDefaultDestinationObjects()
        {
            return new List<DestinationObject>
            {
                new DestinationObject("lead", "https://YOUR_REST_ID.mktorest.com/rest/v1/leads.json",
                    "https://YOUR_REST_ID.mktorest.com/rest/v1/leads/describe.json",
                    "https://developers.marketo.com/documentation/rest/createupdate-leads/", "result", "https://YOUR_REST_ID.mktorest.com/rest/v1/leads.json"),
                new DestinationObject("opportunity", "https://YOUR_REST_ID.mktorest.com/rest/v1/opportunities.json",
                    "https://YOUR_REST_ID.mktorest.com/rest/v1/opportunities/describe.json",
                    "https://developers.marketo.com/documentation/opportunity-api/createupdateupsert-opportunities/", "result[0].fields", "https://YOUR_REST_ID.mktorest.com/rest/v1/opportunities/delete.json")
            };
        }

        /// <summary>
        /// Each failure shows its own message and returns null, so callers only need to test for
        /// null.
        /// </summary>
        private IRestConnection GetConnection()
        {
            if (SelectedConnectionManager == null)
            {
                _dialogService.ShowMessage("You must select a connection manager", "Select connection manager.");
                return null;
            }

            var connectionManager = SelectedConnectionManager.Connection;

            if (connectionManager == null)
            {
                _dialogService.ShowMessage("You selected connection manager is invalid. Choose a Marketo connection manager", "Invalid connection manager.");
                return null;
            }

            IRestConnection restConnection;

            try
            {
                // The explicit cast throws when the acquired object is not an IRestConnection,
                // which the catch below reports the same way as a failed acquisition.
                restConnection = ((IRestConnection)connectionManager.AcquireConnection(null));

                if (restConnection == null)
                {
                    _dialogService.ShowMessage("You selected connection manager is invalid. Choose a Marketo connection manager", "Invalid connection manager.");
                    return null;
                }
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture,
                    "Could not acquire a connection to Marketo. Error was '{0}'", exception.Message), "Invalid connection manager.");
                return null;
            }

            return restConnection;
        }

        /// <summary>
        /// Starts from the built-in objects and adds one entry per custom object the server lists.
        /// It returns an empty list when GetConnection fails, and on any other exception it returns
        /// whatever was gathered, at least the two built-in objects.
        /// </summary>
        private List<DestinationObject> GetDestinationObjectsFromServer()
        {
            var destinationObjects = new List<DestinationObject>();
            ConnectionManager connection = null;

            try
            {
                destinationObjects.AddRange(GetDefaultDestinationObjects());
                // Read before acquiring so the finally block can release the connection; with no
                // connection manager selected this throws, and the catch returns the built-in
                // objects after its message.
                connection = SelectedConnectionManager.Connection;
                var endPointParameters = new List<EndpointParameterWithValue>();
                var restConnection = GetConnection();

                if (restConnection == null)
                {
                    return new List<DestinationObject>();
                }

                const string rootUrl = "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects.json";
                // The list URL gets the account's REST id before the request is sent.
                var objectListUrl = GetEndPointFromConnectionManagerUrl(rootUrl);

                var resultJson = restConnection.GetStringFromEndPoint(objectListUrl,
                    endPointParameters);
                // Reads the "name" field of each element under the JSON "result" node into a row
                // keyed "name".
                var jsonUnpacker = new JsonUnpacker(new Dictionary<string, string>
                {
                    {"name", "name"}
                }, "result");

                var destinationObjectList = jsonUnpacker.UnpackData(resultJson);

                // Each custom object's URLs are built from its name; they all share one help page
                // and read describe fields from "result[0].fields".
                destinationObjects.AddRange(destinationObjectList.Select(result => new DestinationObject(result["name"].ToString(),
                    string.Format(CultureInfo.InvariantCulture,
                        "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects/{0}.json",
                        result["name"].ToString()),
                    string.Format(CultureInfo.InvariantCulture,
                        "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects/{0}/describe.json",
                        result["name"].ToString()),
                    "https://developers.marketo.com/documentation/custom-api/createupdateupsert-custom-objects/",
                    "result[0].fields",
                    string.Format(CultureInfo.InvariantCulture,
                        "https://YOUR_REST_ID.mktorest.com/rest/v1/customobjects/{0}/delete.json",
                        result["name"].ToString()))));
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture,
                        "Could not get objects from the server. The error was '{0}'", exception.Message),
                        "Get Objects From Server Failed.");
            }
            finally
            {
                if (connection != null)
                {
                    connection.ReleaseConnection(null);
                }
            }

            return destinationObjects;
        }

        /// <summary>
        /// Gets or sets the round trip pause in seconds.
        /// </summary>
        /// <value>
        /// The round trip pause in seconds.
        /// </value>
        public int RoundTripPauseInSeconds
        {
            get { return _roundTripPauseInSeconds; }
            set
            {
                // Notifies only on a real change; nothing else depends on this value until Save
                // writes it.
                if (_roundTripPauseInSeconds == value) return;
                _roundTripPauseInSeconds = value;
                RaisePropertyChanged("RoundTripPauseInSeconds");
            }
        }

        private string _action = string.Empty;

        /// <summary>
        /// Gets or sets the type of the action.
        /// </summary>
        /// <value>
        /// The type of the action.
        /// </value>
        public string Action
        {
            get { return _action; }

            set
            {
                // Assignments are ignored until an object is chosen, since the mappings and
                // parameters built next depend on it.
                if (DestinationObject == null) return;
                if (value == null) return;

                var oldValue = _action;

                // The field is set before UpdateSelectedAction runs, because
                // CreateColumnMappingsFromMetadata reads the new Action through the getter. There
                // is no equality check, so setting the same value again still rebuilds parameters
                // and mappings.
                _action = value;
                RaisePropertyChanged(() => Action);
                // SupportsDeleteBy is derived from Action, so it is announced whenever Action
                // changes.
                RaisePropertyChanged(() => SupportsDeleteBy);

                UpdateSelectedAction(oldValue, value);
            }
        }

        private List<ListItem> _errorHandlingTypes;

        /// <summary>
        /// Gets the error handling types.
        /// </summary>
        /// <value>
        /// The error handling types.
        /// </value>
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                if (_errorHandlingTypes != null)
                {
                    return _errorHandlingTypes;
                }

                // Built once from the DTSRowDisposition enum and cached for later reads.
                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);

                return _errorHandlingTypes;
            }
        }

        private DTSRowDisposition _errorHandlingDisposition = DTSRowDisposition.RD_IgnoreFailure;

        /// <summary>
        /// Gets or sets the type of the error handling.
        /// </summary>
        /// <value>
        /// The type of the error handling.
        /// </value>
        public DTSRowDisposition ErrorHandlingType
        {
            get { return _errorHandlingDisposition; }
            set
            {
                // No change notification is raised; the value only matters when Save writes it to
                // the first input.
                _errorHandlingDisposition = value;
            }
        }

        private ObservableCollection<ListItem> _actions;

        /// <summary>
        /// Gets or sets the actions.
        /// </summary>
        /// <value>
        /// The actions.
        /// </value>
        public ObservableCollection<ListItem> Actions
        {
            get { return _actions; }
            set
            {
                _actions = value;
                RaisePropertyChanged(() => Actions);
            }
        }

        private ObservableCollection<ExternalColumnMapping> _externalColumnMappings;

        /// <summary>
        /// Gets or sets the external column mappings.
        /// </summary>
        /// <value>
        /// The external column mappings.
        /// </value>
        public ObservableCollection<ExternalColumnMapping> ExternalColumnMappings
        {
            get { return _externalColumnMappings; }
            set
            {
                _externalColumnMappings = value;
                RaisePropertyChanged(() => ExternalColumnMappings);
            }
        }

        private readonly IList<VirtualInputColumn> _virtualInputColumns;

        /// <summary>
        /// Gets the virtual input columns.
        /// </summary>
        /// <value>
        /// The virtual input columns.
        /// </value>
        public IList<VirtualInputColumn> VirtualInputColumns
        {
            // The list from construction, headed by the "<ignore>" entry.
            get { return _virtualInputColumns; }
        }

        private ObservableCollection<EndpointParameterWithValue> _parameters;

        /// <summary>
        /// Gets or sets the end point parameters.
        /// </summary>
        /// <value>
        /// The end point parameters.
        /// </value>
        public ObservableCollection<EndpointParameterWithValue> EndPointParameters
        {
            get { return _parameters; }
            set
            {
                _parameters = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        /// <summary>
        /// Gets or sets the destination object.
        /// </summary>
        /// <value>
        /// The destination object.
        /// </value>
        public DestinationObject DestinationObject
        {
            get { return _destinationObject; }
            set
            {
                // Null is ignored, so the selection cannot be cleared. Any other value, even the
                // current one, runs UpdateSelectedObjectData and so reinitializes the component's
                // metadata.
                if (value == null) return;

                _destinationObject = value;
                RaisePropertyChanged(() => DestinationObject);
                UpdateSelectedObjectData(_destinationObject.ObjectName);
            }
        }

        private void UpdateSelectedAction(string previousAction, string newAction)
        {
            // The previous mappings are copied before the new list is built, so the user's choices
            // can be carried over by column name.
            var oldMappings = ExternalColumnMappings.ToList();
            var columnMappings = CreateColumnMappingsFromMetadata(_metaData);

            //The parameters on the endpoint differ between 
            //create, update and delete actions. Need to update 
            //the endpoint parameters for the selected action.
            EndPointParameters = new ObservableCollection<EndpointParameterWithValue>(DestinationObject.GetEndPointParametersForObject(newAction));

            // Moving into or out of delete resets the endpoint to the object's main URL with the
            // REST id filled in; Save then writes the delete URL for delete regardless of this
            // value.
            if (previousAction == "delete" || newAction == "delete")
            {
                DestinationObjectEndPoint = GetEndPointFromConnectionManagerUrl(DestinationObject.EndPointUrl);
                //set the dropdown to be something
                DeleteBy = "idField";
            }

            //if the action changes we need to redo metadata
            //but copy over any settings from the old metadata.
            if (previousAction != "delete" && newAction != "delete")
            {
                // Mappings carry over only between non-delete actions, because delete offers a
                // different set of columns, either id or dedupe fields. For example, moving from
                // "createOrUpdate" to an update action keeps an "email" mapping when "email"
                // appears in both lists.
                foreach (var mapping in oldMappings)
                {
                    var newMapping = columnMappings.FirstOrDefault(x => x.ExternalColumnName == mapping.ExternalColumnName);

                    if (newMapping != null)
                    {
                        newMapping.InputColumnID = mapping.InputColumnID;
                        newMapping.InputColumnName = mapping.InputColumnName;
                    }
                }
            }

            ExternalColumnMappings = new ObservableCollection<ExternalColumnMapping>(columnMappings);
        }

        private void UpdateSelectedObjectData(string destinationObjectName)
        {
            // Looks the object up by name in the fetched list and returns silently when it is
            // missing.
            var detail = DestinationObjects.FirstOrDefault(x => x.ObjectName == destinationObjectName);

            if (detail == null)
            {
                return;
            }

            // These parameters use the previous action; setting Action below rebuilds them for
            // "createOrUpdate".
            EndPointParameters = new ObservableCollection<EndpointParameterWithValue>(detail.GetEndPointParametersForObject(Action));
            EndPointApiHelpUrl = detail.EndPointApiUrl;
            DestinationObjectEndPoint = GetEndPointFromConnectionManagerUrl(detail.EndPointUrl);
            Actions = new ObservableCollection<ListItem>(detail.GetActionsBasedOnObject());
            // Selecting an object always resets the action; this runs UpdateSelectedAction, which
            // rebuilds parameters and mappings before the metadata is reinitialized below.
            Action = "createOrUpdate";
            // These properties are written before ReinitializeMetaData so that reinitializing
            // reads the newly chosen object and its describe settings, not the previous ones.
            _metaData.CustomPropertyCollection["Destination Object"].Value = destinationObjectName;
            _metaData.CustomPropertyCollection["Destination Object Describe Endpoint"].Value = GetEndPointFromConnectionManagerUrl(detail.DescribeEndPoint);
            _metaData.CustomPropertyCollection["Destination Object Describe Endpoint Root Json Path"].Value = detail.DescribeResultRootJson;

            // Throws when no connection manager is selected; this happens outside the try block,
            // so the metadata is not reinitialized.
            SaveConnectionManager(SelectedConnectionManager.Connection, "MarketoConnection", _metaData);

            try
            {
                _designTimeComponent.AcquireConnections(null);
                _designTimeComponent.ReinitializeMetaData();
                _designTimeComponent.ReleaseConnections();
                // Runs after reinitializing so names are matched against the new external columns;
                // the mappings are then rebuilt from the resulting links.
                MapColumnsBasedOnName();

                ExternalColumnMappings = new ObservableCollection<ExternalColumnMapping>(CreateColumnMappingsFromMetadata(_metaData));
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(exception.Message, "An error occurred getting metadata");
            }
        }

        private void MapColumnsBasedOnName()
        {
            // Every upstream virtual column gets a usage: read-only and linked when an external
            // column shares its name, ignored otherwise.
            var input = _metaData.InputCollection[0];
            //Get external metadata from the destination column collection
            var colCol = input.GetVirtualInput();

            foreach (IDTSVirtualInputColumn100 column in colCol.VirtualInputColumnCollection)
            {
                // Names are compared without case under the current culture, so an upstream
                // "Email" links to an external "email"; when several external names differ only in
                // case, the first one wins.
                var childProperty = input.ExternalMetadataColumnCollection
                                            .OfType<IDTSExternalMetadataColumn100>()
                    //See if the external column on the target side exists on destination
                    .FirstOrDefault(x => string.Equals(x.Name, column.Name, StringComparison.CurrentCultureIgnoreCase));

                if (childProperty != null)
                {
                    var inputColumn = _designTimeComponent.SetUsageType(input.ID, colCol,
                                                                        column.LineageID,
                                                                        DTSUsageType.UT_READONLY);

                    //Set the lineage of the external to the input column that is the same name and data type basically
                    inputColumn.ExternalMetadataColumnID = childProperty.ID;
                }
                else
                {
                    // Setting ignored removes any link made for this column by an earlier
                    // selection.
                    _designTimeComponent.SetUsageType(input.ID, colCol, column.LineageID, DTSUsageType.UT_IGNORED);
                }
            }
        }

        private string GetEndPointFromConnectionManagerUrl(string endPoint)
        {
            if (SelectedConnectionManager.Connection == null) return endPoint;
            var connectionManager = SelectedConnectionManager.Connection;
            var apiUrl = connectionManager.Properties["RestApiUrl"].GetValue(connectionManager).ToString();
            var reg = new Regex(@"http[s]?://([0-9a-zA-Z\-_]+)");

            var matches = reg.Matches(apiUrl);

            if (matches.Count <= 0)
            {
                return apiUrl;
            }

            var restId = matches[0].Groups[1].Value;

            endPoint = endPoint.Replace("YOUR_REST_ID", restId);

            return endPoint;
        }

        /// <summary>
        /// Determines whether [supports delete by].
        /// </summary>
        public bool SupportsDeleteBy
        {
            get
            {
                // True only for an object that supports choosing the delete key, and only while
                // Action is "delete".
                return _destinationObject != null && _destinationObject.SupportsDeleteBy && Action == "delete";
            }
        }

        /// <summary>
        /// Gets the delete by options.
        /// </summary>
        /// <value>
        /// The delete by options.
        /// </value>
        public List<string> DeleteByOptions
        {
            // A new list on every read; its values are the strings that
            // CreateColumnMappingsFromMetadata and UpdateSelectedAction compare against.
            get { return new List<string> { "idField", "dedupeFields" }; }
        }

        private string _deleteBy = string.Empty;

        /// <summary>
        /// Gets or sets the delete by option
        /// </summary>
        /// <value>
        /// The delete by.
        /// </value>
        public string DeleteBy
        {
            get { return _deleteBy; }
            set
            {
                // There is no guard or equality check, so every assignment, including the one
                // UpdateSelectedAction makes, rebuilds the mappings.
                _deleteBy = value;
                RaisePropertyChanged(() => DeleteBy);
                UpdateDeleteByOptions();
            }
        }

        private void UpdateDeleteByOptions()
        {
            // Mappings are rebuilt from the input columns stored in the metadata, so selections
            // made in the grid but not yet saved are not kept.
            ExternalColumnMappings = new ObservableCollection<ExternalColumnMapping>(CreateColumnMappingsFromMetadata(_metaData));
        }

        private ObservableCollection<DestinationObject> _destinationObjects;

        /// <summary>
        /// Gets or sets the destination objects.
        /// </summary>
        /// <value>
        /// The destination objects.
        /// </value>
        public ObservableCollection<DestinationObject> DestinationObjects
        {
            get { return _destinationObjects ; }
            set
            {
                _destinationObjects = value;
                RaisePropertyChanged(() => DestinationObjects);
            }
        }

        private int _batchSize = 300;

        /// <summary>
        /// Gets or sets the size of the batch.
        /// </summary>
        /// <value>
        /// The size of the batch.
        /// </value>
        public int BatchSize
        {
            get { return _batchSize; }
            set
            {
                // Not range-checked here; Validate rejects values outside 1 to 300 on Save.
                _batchSize = value;
                RaisePropertyChanged(() => BatchSize);
            }
        }

        private string _endPointApiHelpUrl = string.Empty;

        /// <summary>
        /// Gets or sets the end point API help URL.
        /// </summary>
        /// <value>
        /// The end point API help URL.
        /// </value>
        public string EndPointApiHelpUrl
        {
            get { return _endPointApiHelpUrl; }
            set
            {
                // Set only when an object is selected, so after loading it stays empty until the
                // user picks an object.
                _endPointApiHelpUrl = value;
                RaisePropertyChanged(() => EndPointApiHelpUrl);
            }
        }

        private string _destinationObjectEndPoint = string.Empty;

        /// <summary>
        /// Gets or sets the destination object end point.
        /// </summary>
        /// <value>
        /// The destination object end point.
        /// </value>
        public string DestinationObjectEndPoint
        {
            get { return _destinationObjectEndPoint; }
            set
            {
                // Written on Save for every action except delete, which uses the object's delete
                // URL instead.
                _destinationObjectEndPoint = value;
                RaisePropertyChanged(() => DestinationObjectEndPoint);
            }
        }

        /// <summary>
        /// Reentrancy guard: while a connection manager is being created, assignments to
        /// SelectedConnectionManager are ignored so creation does not start again.
        /// </summary>
        private bool _isCreatingConnection;

        /// <summary>
        /// Gets or sets the selected connection.
        /// </summary>
        /// <value>
        /// The selected connection.
        /// </value>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                if (_isCreatingConnection) return;

                // Choosing the create-new entry opens creation and selects whatever
                // CreateConnectionManager returns: the new manager, the "<Select Connection
                // Manager>" entry, or null.
                if (value.Name == CreateNewConnectionManager)
                {
                    _isCreatingConnection = true;
                    _selectedConnectionManager = CreateConnectionManager();
                    _isCreatingConnection = false;
                }
                else
                {
                    _selectedConnectionManager = value;
                }

                // The runtime connection is written on every selection, before Save.
                SaveConnectionManager(_selectedConnectionManager.Connection, "MarketoConnection", _metaData);

                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;

        /// <summary>
        /// Gets or sets the internal connections.
        /// </summary>
        /// <value>
        /// The internal connections.
        /// </value>
        public ObservableCollection<ConnectionManagerWrapper> SocialConnectionManagers
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => SocialConnectionManagers);
            }
        }

        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {
                // The flag is cleared in the finally block, so it resets even when creation
                // throws.
                _isCreatingConnection = true;

                var service = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                if (service != null)
                {
                    // Only the first created connection is used; it is wrapped, added to the bound
                    // list, written as the runtime connection and returned by ID.
                    var connections = service.CreateConnection("MarketoConnectionManagerTF");

                    if (connections != null && connections.Count > 0)
                    {
                        var connection = connections[0] as ConnectionManager;

                        _internalConnections.Add(new ConnectionManagerWrapper(connection));
                        RaisePropertyChanged(() => SocialConnectionManagers);

                        SaveConnectionManager(connection, "MarketoConnection", _metaData);

                        return _internalConnections.FirstOrDefault(x => x.ID == connection.ID);
                    }

                    // When nothing is created, the service is missing or creation fails, the
                    // "<Select Connection Manager>" entry is returned, or null if the list has no
                    // such entry.
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
                return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
            }
            finally
            {
                _isCreatingConnection = false;
            }

            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        /// <summary>
        /// Gets the get objects command.
        /// </summary>
        /// <value>
        /// The get objects command.
        /// </value>
        public RelayCommand GetDestinationObjectsCommand { get; private set; }

        /// <summary>
        /// Gets the refresh metadata command.
        /// </summary>
        /// <value>
        /// The refresh metadata command.
        /// </value>
        public RelayCommand RefreshMetadataCommand { get; private set; }

        /// <summary>
        /// Rebuilds the external columns for the current object and action while keeping existing
        /// mappings by external column name; unlike selecting an object, it neither resets Action
        /// nor maps columns by name.
        /// </summary>
        private void RefreshMetadata()
        {
            try
            {
                // Captured before reinitializing, because the new mappings come from metadata that
                // ReinitializeMetaData replaces.
                var currentMappings = ExternalColumnMappings.ToList();

                _metaData.CustomPropertyCollection["Destination Object"].Value = DestinationObject.ObjectName;
                _metaData.CustomPropertyCollection["Destination Object Describe Endpoint"].Value = GetEndPointFromConnectionManagerUrl(DestinationObject.DescribeEndPoint);
                _metaData.CustomPropertyCollection["Destination Object Describe Endpoint Root Json Path"].Value = DestinationObject.DescribeResultRootJson;

                SaveConnectionManager(SelectedConnectionManager.Connection, "MarketoConnection", _metaData);

                try
                {
                    _designTimeComponent.AcquireConnections(null);
                }
                catch (Exception)
                {
                    // Returns before reinitializing, so the metadata and mappings stay as they
                    // were.
                    _dialogService.ShowMessage("Could not acquire connection. Open the Marketo Connection Manager to verify the connection settings.", "Could not acquire connection.");
                    return;
                }

                _designTimeComponent.ReinitializeMetaData();
                _designTimeComponent.ReleaseConnections();
                
                var newMappings = CreateColumnMappingsFromMetadata(_metaData);

                // For example, if "email" was mapped to lineage 57 and the refreshed list still
                // has "email", it keeps 57; columns the object no longer has drop out, and new
                // ones start unmapped.
                foreach (var mapping in currentMappings)
                {
                    var newMapping = newMappings.FirstOrDefault(x => x.ExternalColumnName == mapping.ExternalColumnName);

                    if (newMapping != null)
                    {
                        newMapping.InputColumnID = mapping.InputColumnID;
                        newMapping.InputColumnName = mapping.InputColumnName;
                    }
                }

                ExternalColumnMappings = new ObservableCollection<ExternalColumnMapping>(newMappings);
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(string.Format(CultureInfo.InvariantCulture, "Could not refresh metadata. Error was '{0}'", exception.Message), "Could not refresh metadata.");
            }
        }

        /// <summary>
        /// Gets the view API document command.
        /// </summary>
        /// <value>
        /// The view API document command.
        /// </value>
        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        private void ViewApiDocument(string helpUrl)
        {
            if (!string.IsNullOrEmpty(helpUrl))
            {
                // Opens the URL with the system's default handler; an empty or null URL is
                // ignored.
                Process.Start(helpUrl);
            }
        }

        /// <summary>
        /// Gets the save command.
        /// </summary>
        /// <value>
        /// The save command.
        /// </value>
        public RelayCommand SaveCommand { get; private set; }

        private RelayCommand _closeCommand;

        /// <summary>
        /// Gets the close command.
        /// </summary>
        /// <value>
        /// The close command.
        /// </value>
        public System.Windows.Input.ICommand CloseCommand
        {
            get
            {
                // Created on first use and cached.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public virtual void Close()
        {
            // Raised only when a handler is attached.
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Determines whether this instance can close.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance can close; otherwise, <c>false</c>
        /// </returns>
        public virtual bool CanClose()
        {
            return true;
        }

        private string Validate()
        {
            // Collects every problem into one newline-separated message; an empty string means the
            // settings are valid.
            var result = string.Empty;

            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                result += "Select a connection manager.\n";
            }

            if (DestinationObject == null)
            {
                result += "Choose a destination object.\n";
            }

            // At least one mapping must point to a real upstream column; the "<ignore>" entry's
            // LineageID of 0 does not count.
            if (!ExternalColumnMappings.Any(x => x.InputColumnID > 0))
            {
                result += "You must map at least one column.\n";
            }

            // Accepts 1 to 300 inclusive; for example 0 and 301 both fail.
            if (BatchSize > 300 || BatchSize < 1)
            {
                result += "Batch Size must be between 1 and 300.\n";
            }

            result += ValidateRequiredParameters();

            return result;
        }

        private string ValidateRequiredParameters()
        {
            StringBuilder sb = new StringBuilder(100);

            foreach (EndpointParameterWithValue parameter in EndPointParameters)
            {
                // A required parameter fails when its value's text is empty.
                if (parameter.Required && string.IsNullOrEmpty(parameter.Value.ToString()))
                {
                    sb.AppendLine(
                        string.Format("Parameter '{0}' is required.", parameter.Name));
                }
            }

            return sb.ToString();
        }

        private void Save()
        {
            try
            {
                // Nothing is written to the metadata until validation passes, so a failed Save
                // leaves the component as it was.
                var failedValidation = Validate();

                if (!string.IsNullOrEmpty(failedValidation))
                {
                    _dialogService.ShowMessage(failedValidation, "Validation Failed");
                    return;
                }

                var input = _metaData.InputCollection[0];
                var colCol = input.GetVirtualInput();

                // Every upstream column is first reset to ignored so that links from earlier saves
                // do not survive a mapping that was cleared.
                foreach (IDTSVirtualInputColumn100 virtualInputColumn in colCol.VirtualInputColumnCollection)
                {
                    //Set to ignored
                    _designTimeComponent.SetUsageType(input.ID, colCol, virtualInputColumn.LineageID, DTSUsageType.UT_IGNORED);
                }

                //now update to those which are actually mapped
                foreach (ExternalColumnMapping attributeMapping in _externalColumnMappings)
                {
                    // Only mapped rows are linked; each is made read-only and tied to its external
                    // column by ID.
                    if (attributeMapping.InputColumnID > 0)
                    {
                        IDTSInputColumn100 iCol100 = _designTimeComponent.SetUsageType(input.ID, colCol,
                            attributeMapping.InputColumnID,
                            DTSUsageType.UT_READONLY);

                        iCol100.ExternalMetadataColumnID = attributeMapping.ExternalColumnID;
                    }
                }


                _metaData.CustomPropertyCollection["Destination Object"].Value = DestinationObject.ObjectName;
                _metaData.CustomPropertyCollection["Destination Object Describe Endpoint"].Value = GetEndPointFromConnectionManagerUrl(DestinationObject.DescribeEndPoint);

                // Delete writes the object's delete URL with the REST id filled in; every other
                // action writes the endpoint shown in the dialog.
                if(Action == "delete")
                {
                    _metaData.CustomPropertyCollection["Destination Object Endpoint"].Value = GetEndPointFromConnectionManagerUrl(DestinationObject.DeleteEndpointUrl);
                }
                else
                {
                    _metaData.CustomPropertyCollection["Destination Object Endpoint"].Value = DestinationObjectEndPoint;
                }


                _metaData.CustomPropertyCollection["Destination Object Describe Endpoint Root Json Path"].Value = DestinationObject.DescribeResultRootJson;
                _metaData.CustomPropertyCollection["Round Trip Pause In Seconds"].Value = RoundTripPauseInSeconds;
                _metaData.CustomPropertyCollection["Batch Size"].Value = BatchSize;
                // Parameters are stored as XML and read back by LoadProperties through the same
                // serializer.
                _metaData.CustomPropertyCollection["Destination Object Parameters"].Value = ListToXmlSerializer.SerializeListObject(new List<EndpointParameterWithValue>(EndPointParameters));
                _metaData.CustomPropertyCollection["Action"].Value = Action;
                _metaData.CustomPropertyCollection["DeleteBy"].Value = DeleteBy;

                _metaData.InputCollection[0].ErrorRowDisposition = _errorHandlingDisposition;

                SaveConnectionManager(SelectedConnectionManager.Connection, "MarketoConnection", _metaData);

                // The dialog closes only after every property is written; any exception is shown
                // instead, and the dialog stays open.
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception exception)
            {
                _dialogService.ShowErrorMessage(exception.Message, "Error Occurred");
            }
        }

        public delegate void SaveMetaData(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections);
    }
}
