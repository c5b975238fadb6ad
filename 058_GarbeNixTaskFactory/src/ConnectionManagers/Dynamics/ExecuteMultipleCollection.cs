/*
 * Stores ExecuteMultipleAction objects in a dictionary keyed by insertion order and finds them by
 * key, by ExecutionIndex or by Id. The lookups by ExecutionIndex and by Id scan every entry and
 * return null when none match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Actions are keyed by insertion order: the key is one more than the highest key in use,
    /// starting at 0.
    /// </summary>
    public class ExecuteMultipleCollection
    {

        Dictionary<int, ExecuteMultipleAction> actions = new Dictionary<int, ExecuteMultipleAction>();


        public ExecuteMultipleCollection()
        {

        }


        public void AddAction(ExecuteMultipleAction action)
        {
            // The next key follows the highest key in use, so it stays unique after Remove.
            actions.Add(NextKey(), action);
        }

        /// <summary>
        /// Scans all keys for the maximum, so each add takes time in proportion to Count. Example:
        /// keys 0,1,2 with 1 removed give 3, but with 2 removed instead, 2 is handed out again.
        /// </summary>
        private int NextKey()
        {
            return actions.Count == 0 ? 0 : actions.Keys.Max() + 1;
        }

        public void AddActions(List<ExecuteMultipleAction> actions)
        {
            foreach (ExecuteMultipleAction action in actions)
            {
                this.actions.Add(NextKey(), action);
            }
        }

        /// <summary>
        /// Returns the live dictionary, so changes made by callers alter the collection.
        /// </summary>
        public Dictionary<int, ExecuteMultipleAction> GetActions()
        {
            return actions;
        }

        /// <summary>
        /// Looks up by key, not by ExecutionIndex; an unknown key throws KeyNotFoundException.
        /// </summary>
        public ExecuteMultipleAction GetActionByIndex( int index)
        {
            return actions[index]; 
        }

        public int Count
        {
            get { return actions.Count; }
        }

        public void Clear()
        {
            actions.Clear();
        }

        public void Remove(int key)
        {
            actions.Remove(key);
        }

        public ExecuteMultipleAction GetActionByExecutionIndex(int index)
        {
           // With no match, FirstOrDefault yields a default pair whose Value is null; with
           // duplicates, the first entry in enumeration order wins.
           return actions.Where(a => a.Value.ExecutionIndex == index).FirstOrDefault().Value;               
        }

        internal ExecuteMultipleAction GetActionById(Guid? id)
        {
            if (id == null)
            {
                return null;
            }
            return actions.Where(a => a.Value.Id == id).FirstOrDefault().Value;
        }


    }
}
