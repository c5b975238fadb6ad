using System;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{

    /// <summary>
    /// One request in a batch of create, update or delete calls, with its result id, error details
    /// and ordering links.
    /// </summary>
    public class ExecuteMultipleAction
    {
        // The request associated with this row, i.e., Create, Update, Delete, or other.
        object request;
        /// <summary>
        /// The entity row this request was built from; not set by the constructor.
        /// </summary>
        IDynamicsEntity entity;
        string fieldToReturn;
        /// <summary>
        /// Position of this request in the batch; GetActionByExecutionIndex looks actions up by it.
        /// </summary>
        int executionIndex;
        //indicates the GUID of the object created in Dynamics
        Guid? id;
        /// <summary>
        /// Error fields stay at 0 and null until a result is recorded.
        /// </summary>
        int errorCode;
        string errorMessage;
        List<object> childRequests;
        //this is a link to another execute multiple task that must be completed 
        //first like in the case of a parallel execution that must be resolved
        int previousExecutionIndex;
        /// <summary>
        /// Empty until set, never null after construction.
        /// </summary>
        string action;

        public ExecuteMultipleAction(object request, string fieldToReturn)
        {
            Request = request; //this is the organization request that will be executed
            FieldToReturn = fieldToReturn;//this is the field, other than Id, that needs to be returned because it is different than the generic Id
            // Starts as an empty list so callers can add child requests without a null check.
            ChildRequests = new List<object>();
            this.Action = string.Empty;
        }

        public object Request
        {
            get { return request; }
            set { request = value; }
        }

        public IDynamicsEntity Entity
        {
            get { return entity; }
            set { entity = value; }
        }

        public string FieldToReturn
        {
            get { return fieldToReturn; }
            set { fieldToReturn = value; }
        }

        public int ExecutionIndex
        {
            get { return executionIndex; }
            set { executionIndex = value; }
        }

        public Guid? Id
        {
            get { return id; }
            set { id = value; }
        }

        public int ErrorCode
        {
            get { return errorCode; }
            set { errorCode = value; }
        }

        public string ErrorMessage
        {
            get { return errorMessage; }
            set { errorMessage = value; }
        }
       

        //Supports the ability to create nested requests for more complex scenarios
        public List<object> ChildRequests
        {
            get { return childRequests; }
            set { childRequests = value; }
        }

        

        public int PreviousExecutionIndex
        {
            get { return previousExecutionIndex; }
            set { previousExecutionIndex = value; }
        }

        public string Action
        {
            get { return action; }
            set { action = value; }
        }
    }
}
