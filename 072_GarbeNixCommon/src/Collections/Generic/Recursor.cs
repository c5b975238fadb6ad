using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Collections.Generic
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Recursor", Justification = "Spelling is correct")]
  public class Recursor<T> 
      where T : class, IEnumerable<T>
  {
    /// <summary>
    /// Recursion during the pre-recursion event moves down.
    /// </summary>
    public event EventHandler<PreRecurseEventArgs<T>> PreRecurseItem;

    /// <summary>
    /// During the post recursion event, it moves up.
    /// </summary>
    public event EventHandler<PostRecurseEventArgs<T>> PostRecurseItem;

    /// <summary>
    /// Raises PreRecurseItem before a child's subtree and PostRecurseItem after it; a Cancel from
    /// either event stops the whole walk through every level.
    /// </summary>
    private bool RecurseBoth(T rootItem, T parent, int currentLevel, object tag)
    {
      foreach (var child in rootItem)
      {
        var preRecurseEvent = new PreRecurseEventArgs<T>(child, rootItem, parent, currentLevel, tag);
        PreRecurseItem.Raise(this, preRecurseEvent);
        if (preRecurseEvent.Cancel)
        {
          return false;
        }

        if (!preRecurseEvent.SkipChildren)
        {
          // The parent argument is passed down unchanged, so every event reports the starting root
          // as its parent, while the second argument is the direct container.
          var returnValue = RecurseBoth(child, parent, currentLevel + 1, tag);
          if (!returnValue)
          {
            return false;
          }
        }

        var postRecurseEvent = new PostRecurseEventArgs<T>(child, rootItem, parent, currentLevel, tag);
        PostRecurseItem.Raise(this, postRecurseEvent);

        if (postRecurseEvent.Cancel)
        {
          return false;
        }
      }

      return true;
    }

    /// <summary>
    /// Children are handled before their own post event, so the deepest items are reported first.
    /// </summary>
    private bool RecurseUp(T rootItem, T parent, int currentLevel, object tag)
    {
      foreach (var child in rootItem)
      {
        var returnValue = RecurseUp(child, parent, currentLevel + 1, tag);
        if (!returnValue)
        {
          return false;
        }

          var postRecurseEvent = new PostRecurseEventArgs<T>(child, rootItem, parent, currentLevel, tag);
          PostRecurseItem.Raise(this, postRecurseEvent);

          if (postRecurseEvent.Cancel)
          {
              return false;
          }
      }

      return true;
    }

    /// <summary>
    /// SkipChildren skips only that child's subtree; its siblings are still visited.
    /// </summary>
    private bool RecurseDown(T rootItem, T parent, int currentLevel, object tag)
    {
      foreach (var child in rootItem)
      {
        var preRecurseEvent = new PreRecurseEventArgs<T>(child, rootItem, parent, currentLevel, tag);
        PreRecurseItem.Raise(this, preRecurseEvent);



          if (preRecurseEvent.Cancel)
          {
              return false;
          }

          if (!preRecurseEvent.SkipChildren)
          {
              var returnValue = RecurseDown(child, parent, currentLevel + 1, tag);
              if (!returnValue)
              {
                  return false;
              }
          }
      }

      return true;
    }

    /// <summary>
    /// Initiates the recursion.
    /// </summary>
    /// <param name="rootItem"> The root item.</param>
    public void Recurse(T rootItem)
    {
      Recurse(rootItem, null);
    }

    /// <summary>
    /// Will begin recursion on the given T object.
    /// </summary>
    /// <param name="rootItem">The Root item.</param>
    /// <param name="tag">Tag added to all members of the Argument classes.</param>
    public void Recurse(T rootItem, object tag)
    {
      // Picks the walk that matches which events have handlers; with no handlers, nothing is
      // walked.
      if (PreRecurseItem != null)
      {
        if (PostRecurseItem != null)
        {
          RecurseBoth(rootItem, rootItem, 0, tag);
        }
        else
        {
          RecurseDown(rootItem, rootItem, 0, tag);
        }
      }
      else
       if (PostRecurseItem != null)
       {
         RecurseUp(rootItem, rootItem, 0, tag);
       }
    }

    /// <summary>
    /// Will begin recursion on the given T object. The RootItem events will have the current level of zero.
    /// </summary>
    /// <param name="rootItem">The Root item.</param>
    public void RecurseWithTopLevelEvents(T rootItem)
    {
      RecurseWithTopLevelEvents(rootItem, null);
    }

    /// <summary>
    /// Will begin recursion on the given T object.
    /// </summary>
    /// <param name="rootItem">The Root item.</param>
    /// <param name="tag">Tag added to all members of the Argument classes.</param>
    public void RecurseWithTopLevelEvents(T rootItem, object tag)
    {
        // The root gets its own events at level 0 with no parent or container, and its children
        // start at level 1.
        var preRecurseEvent = new PreRecurseEventArgs<T>(rootItem, default(T), default(T), 0, tag);
        PreRecurseItem.Raise(this, preRecurseEvent);



        // Cancel here ends the walk before the root's post event is raised.
        if (preRecurseEvent.Cancel)
        {
            return;
        }

        if (!preRecurseEvent.SkipChildren)
        {
            if (PreRecurseItem != null)
            {
                if (PostRecurseItem != null)
                {
                    RecurseBoth(rootItem, rootItem, 1, tag);
                }
                else
                {
                    RecurseDown(rootItem, rootItem, 1, tag);
                }
            }
            else if (PostRecurseItem != null)
            {
                RecurseUp(rootItem, rootItem, 1, tag);
            }
        }

        // The root's post event is raised even when SkipChildren was set, but its Cancel has no
        // further effect.
        var postRecurseEvent = new PostRecurseEventArgs<T>(rootItem, default(T), default(T), 0, tag);
        PostRecurseItem.Raise(this, postRecurseEvent);

    }

  }
}
