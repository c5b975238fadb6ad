/*
 * Describes one destination object through six strings fixed at construction, and answers what a
 * UI may offer for that object. The behaviour branches on whether the object name is exactly
 * "lead". GetActionsBasedOnObject lists the selectable write actions.
 * GetEndPointParametersForObject takes one of those action values and returns the optional
 * endpoint parameters it allows. The getters expose the stored strings unchanged, so no call order
 * is required.
 */
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.Models
{
    public class DestinationObject
    {
        /// <summary>
        /// All six fields are readonly and are set only by the constructor, so an instance never
        /// changes after creation.
        /// </summary>
        private readonly string _objectName;
        private readonly string _endPointUrl;
        private readonly string _describeEndPoint;
        private readonly string _endPointApiUrl;
        private readonly string _describeResultRootJson;
        private readonly string _deleteEndpointUrl;

        /// <summary>
        /// Stores the arguments as given, without checks, so null or empty strings pass through to
        /// the getters.
        /// </summary>
        public DestinationObject(string objectName, string endPointUrl, string describeEndPoint, string endPointApiUrl, string describeResultRootJson, string deleteEndpointUrl)
        {
            _objectName = objectName;
            _endPointUrl = endPointUrl;
            _describeEndPoint = describeEndPoint;
            _endPointApiUrl = endPointApiUrl;
            _describeResultRootJson = describeResultRootJson;
            _deleteEndpointUrl = deleteEndpointUrl;
        }

        /// <summary>
        /// Builds a new list on every call, so callers may modify it. Each item pairs a display
        /// label with the action value that GetEndPointParametersForObject expects.
        /// </summary>
        public List<ListItem> GetActionsBasedOnObject()
        {
            List<ListItem> returnList = new List<ListItem>();

            // A null or empty name yields an empty list rather than the generic action set.
            if(String.IsNullOrEmpty(_objectName))
            {
                return returnList;
            }

            // The comparison is case-sensitive, so "Lead" gets the four-item generic list instead
            // of the five-item lead list.
            if(_objectName == "lead")
            {
                returnList.Add(new ListItem("Create Only", "createOnly"));
                returnList.Add(new ListItem("Update Only", "updateOnly"));
                returnList.Add(new ListItem("Create Or Update", "createOrUpdate"));
                returnList.Add(new ListItem("Create Duplicate", "createDuplicate"));
                returnList.Add(new ListItem("Delete", "delete"));
            }
            else
            {
                returnList.Add(new ListItem("Create Only", "createOnly"));
                returnList.Add(new ListItem("Update Only", "updateOnly"));
                returnList.Add(new ListItem("Create Or Update", "createOrUpdate"));
                returnList.Add(new ListItem("Delete", "delete"));
            }

            return returnList;
        }

        /// <summary>
        /// Returns an empty list when no parameter applies; for example a non-lead object with
        /// "createOnly" gets nothing.
        /// </summary>
        public List<EndpointParameterWithValue> GetEndPointParametersForObject(string action)
        {
            List<EndpointParameterWithValue> returnList = new List<EndpointParameterWithValue>();

            // A null name is not "lead", so it falls to the non-lead branch.
            if (_objectName == "lead")
            {
                // For lead, any action other than "delete", including an unknown value, gets the
                // same three parameters. Each starts with an empty value and false as its third
                // argument.
                if (action != "delete")
                {
                    returnList.Add(new EndpointParameterWithValue("lookupField", String.Empty, false)
                    {
                        Description = "(optional) If specified, will use this attribute to find the duplicate. This is the same list of fields that is supported in the Get Multiple Leads by Filter Type API.  If lookUpField is not specified, email will be used for deduplication."
                    });
                    returnList.Add(new EndpointParameterWithValue("asyncProcessing", String.Empty, false)
                    {
                        Description = "(optional) Passed as Boolean (true/false). Used to specify post processing when calling the creating/updating leads. This allows you to make call asynchronously. Default is false."
                    });
                    returnList.Add(new EndpointParameterWithValue("partitionName", String.Empty, false)
                    {
                        Description = "(optional - but required if partitions are setup in your Marketo instance). Lead partition name. If the instance has lead partitions set up, you need to specify the partitionName when you do an upsert call."
                    });
                }
            }
            else
            {
                // For non-lead objects only "updateOnly" adds dedupeField, matching its
                // description's own restriction.
                if(action == "updateOnly")
                {
                    returnList.Add(new EndpointParameterWithValue("dedupeField", string.Empty, false)
                    {
                        Description = "(optional) The deduplication method.  Only valid if action is updateOnly.  Permissible values: dedupeFields, idField. Default: dedupeFields. "
                    });
                }
            }

            return returnList;
        }

        /// <summary>
        /// True for every name except exactly "lead", including null and empty names.
        /// </summary>
        public bool SupportsDeleteBy
        {
            get { return _objectName != "lead"; }
        }

        public string ObjectName
        {
            get { return _objectName; }
        }

        public string DescribeEndPoint
        {
            get { return _describeEndPoint; }
        }

        public string EndPointApiUrl
        {
            get { return _endPointApiUrl; }
        }

        public string EndPointUrl
        {
            get { return _endPointUrl; }
        }

        public string DescribeResultRootJson
        {
            get { return _describeResultRootJson; }
        }

        public string DeleteEndpointUrl
        {
            get { return _deleteEndpointUrl; }
        }
    }
}
