using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Actions are keyed by insertion order: the key is one more than the highest key in use, so
    /// with three actions keyed 0 to 2 the next key is 3.
    /// </summary>
    public class ExecuteMultipleCollection
    {
        public void AddAction(ExecuteMultipleAction action)
        {
            // The next key follows the highest key in use, so it stays unique after Remove.
            _actions.Add(NextKey(), action);
        }

        private int NextKey()
        {
            return _actions.Count == 0 ? 0 : _actions.Keys.Max() + 1;
        }

        public void AddActions(List<ExecuteMultipleAction> actions)
        {
            foreach (ExecuteMultipleAction action in actions)
            {
                _actions.Add(NextKey(), action);
            }
        }

        /// <summary>
        /// Returns the internal dictionary itself, so callers' changes affect this collection.
        /// </summary>
        public Dictionary<int, ExecuteMultipleAction> GetActions()
        {
            return _actions;
        }

        public ExecuteMultipleAction GetActionByIndex(int index)
        {
            // Throws KeyNotFoundException when no action has this key.
            return _actions[index];
        }

        public int Count
        {
            get { return _actions.Count; }
        }

        public void Clear()
        {
            _actions.Clear();
        }

        public void Remove(int key)
        {
            _actions.Remove(key);
        }

        /// <summary>
        /// Get a specific action in the collection.
        /// </summary>
        /// <param name="index">The index of the action in the collection.</param>
        /// <returns>The action in the collection</returns>
        public ExecuteMultipleAction GetActionByExecutionIndex(int index)
        {
            // Returns the first match; with no match, FirstOrDefault gives a default pair whose
            // Value is null.
            return (from a in this._actions where a.Value.ExecutionIndex == index select a).FirstOrDefault().Value;
        }

        /// <summary>
        /// Get an action in the collection by id.
        /// </summary>
        /// <param name="id">The /Id field of the response to lookup.</param>
        /// <returns>The action in the collection.</returns>
        internal ExecuteMultipleAction GetActionById(Guid? id)
        {
            if (!id.HasValue)
                return null;
            // A null id returns null; actions without an Id never match.
            return (from a in _actions where a.Value.Id.HasValue && a.Value.Id.Value == id select a).FirstOrDefault().Value;
        }

        /// <summary>
        /// Create a new instance
        /// </summary>
        public ExecuteMultipleCollection()
        {

        }

        /// <summary>
        /// Actions to execute
        /// </summary>
        private Dictionary<int, ExecuteMultipleAction> _actions = new Dictionary<int, ExecuteMultipleAction>();
    }

    /// <summary>
    /// One request in a batch, with the fields used to match its response and record any error.
    /// </summary>
    public class ExecuteMultipleAction
    {
        public object Request { get; set; }

        public IDynamicsEntity Entity { get; set; }

        public string FieldToReturn { get; set; }

        public int ExecutionIndex { get; set; }

        public Guid? Id { get; set; }

        public int ErrorCode { get; set; }

        public string ErrorMessage { get; set; }

        public List<object> ChildRequests { get; set; }

        public int PreviousExecutionIndex { get; set; }

        /// <summary>
        /// ChildRequests starts as an empty list and Action as an empty string, so neither is null
        /// on a new instance.
        /// </summary>
        public ExecuteMultipleAction(object request, string fieldToReturn)
        {
            Request = request;
            FieldToReturn = fieldToReturn;
            ChildRequests = new List<object>();
            Action = string.Empty;
        }

        public string Action { get; set; }
    }
}
