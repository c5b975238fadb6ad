/*
 * Sorts connection wrappers by name and moves the caller's index from the unsorted input to that
 * same wrapper's position in the sorted list, or -1 if the index was out of range.
 */
namespace App.Validation
{
   internal class ConnectionSelector
   {
      private readonly System.Collections.Generic.IList<GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ConnectionWrapper> _connectionWrappers;

      public ConnectionSelector(System.Collections.Generic.IEnumerable<GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ConnectionWrapper> connectionWrappers,int selectableIndex)
      {
         if (connectionWrappers is null) throw new System.ArgumentNullException("connectionWrappers");
         System.Collections.Generic.List<GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ConnectionWrapper> list = System.Linq.Enumerable.ToList(connectionWrappers);
         GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ConnectionWrapper selected = null;
         // An index outside 0 to Count-1 selects nothing, so SelectableIndex becomes -1 instead of
         // throwing.
         if (selectableIndex >= 0 && selectableIndex < list.Count)
            selected = list[selectableIndex];
         // The wrapper is picked before sorting so the selection follows it: input [B, A] with
         // index 0 picks B, which sits at index 1 once sorted.
         _connectionWrappers = System.Linq.Enumerable.ToList(System.Linq.Enumerable.OrderBy(list,wrapper => wrapper.Name));
         if (!(selected is null))
            SelectableIndex = ConnectionWrappers.IndexOf(selected);
         else
            SelectableIndex = -1;
      }

      public System.Collections.Generic.IList<GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ConnectionWrapper> ConnectionWrappers => _connectionWrappers;

      public int SelectableIndex { get; }
   }
}
