/*
 * Holds a tree of status messages in which each node has text, a type and a key, and a node's type
 * rises to the most severe type found among its children. The child list is guarded by a lock, and
 * enumeration, cloning and serialization all work on snapshot copies of it. A parent listens to
 * each child's Updated event, so a change deep in the tree re-checks severity and raises Updated
 * on each ancestor in turn. Nodes round-trip through XElement, and exceptions become nested
 * subtrees with one level per inner exception.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ActivityLogs;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Activities
{
  public class ActivityMessageNode :
    IEnumerable<ActivityMessageNode>, IXElementSerializable
  {
    public event EventHandler<EventArgs> Updated;

    [Localizable(false)]
    public static String ElementTitle
    {
      get { return "ActivtyNode"; }
    }

    public String                   Text { get; private set; }
    public Guid                     Key { get; private set; }
    public StatusMessageType        MessageType { get; private set; }

    public String LastDescendant
    {
      // Follows the last child down at each level and returns the text of the deepest one reached,
      // or this node's own text if it has no children.
      get { return GetLastDescendantText(this); }
    }

    public Int32 LastDescendantLevel
    {
      // Counts the steps taken along the last-child chain; for root, then child, then grandchild,
      // this gives 2.
      get { return GetLastDescendentLevel(this, 0); }
    }

    /// <summary>
    /// Set to true by the constructor and by ChangeText, and never cleared in this class.
    /// </summary>
    internal Boolean TextDirty { get; set; }

    /// <summary>
    /// Returns a copy taken under the lock, so callers can iterate while other threads add
    /// children.
    /// </summary>
    private List<ActivityMessageNode> children
    {
      get
      {
        lock (_sync)
        {
          return new List<ActivityMessageNode>(_children);
        }
      }
    }

    private readonly List<ActivityMessageNode>  _children = new List<ActivityMessageNode>();
    private readonly Object                     _sync = new Object();

    public ActivityMessageNode(String text, StatusMessageType type)
    {
      MessageType = type;
      Text =        text;
      TextDirty =   true;
      Key =         Guid.NewGuid();
    }

    internal ActivityMessageNode()
    {
    }

    public ActivityMessageNode Add(String text, StatusMessageType type)
    {
      return Add(new ActivityMessageNode(text, type));
    }

    public ActivityMessageNode Add(ActivityMessageNode child)
    {
      if (child == null)
      {
        throw new ArgumentNullException("child");
      }

      // The parent subscribes so that later changes in the child make it re-derive its own type.
      child.Updated += ChildUpdated;

      lock (_sync)
      {
        // Only one Retry child is kept: a second Retry replaces the first one's text instead of
        // being appended.
        if (child.MessageType == StatusMessageType.Retry)
        {
          var existing = _children.FirstOrDefault(x => x.MessageType == StatusMessageType.Retry);
          if (existing != null)
          {
            existing.ChangeText(child.Text);
          }
          else
          {
            _children.Add(child);
          }
        }
        else
        {
          _children.Add(child);
        }
      }

      // When bubbling changes this node's type, Updated has already been raised, so it is raised
      // here only otherwise; each Add raises it once.
      if (!BubbleUpChildStatus(child.MessageType))
      {
        Updated.Raise(this);
      }

      return child;
    }

    public void Add(Exception exception)
    {
      // Each pass nests a new detail node under the previous one, so an exception with one inner
      // exception yields two detail nodes, the second a child of the first.
      var exceptionNode = this;

      while (exception != null)
      {
        exceptionNode = exceptionNode.Add(ActivityMessages.ActivityManager_ExceptionDetail, StatusMessageType.Information);

        var node2 = exception.GetType().Name;
        exceptionNode.Add(node2, StatusMessageType.Error);

        var message = exception.Message;
        if (String.IsNullOrEmpty(message))
        {
          message = ActivityMessages.ConsoleActivityRunner_No_message_;
        }
        exceptionNode.Add(message, StatusMessageType.Error);

        var stackTrace = exception.StackTrace;
        if (String.IsNullOrEmpty(stackTrace))
        {
          stackTrace = ActivityMessages.ConsoleActivityRunner_Unavailable_;
        }
        exceptionNode.Add(stackTrace, StatusMessageType.Information);

        exception = exception.InnerException;
      }
    }

    public ActivityMessageNode Clone()
    {
      // The key is kept, but children are copied straight into the list instead of through Add, so
      // the clones get no Updated wiring and no bubbling.
      var clone = new ActivityMessageNode(Text, MessageType) { Key = Key };

      lock (clone._sync)
      {
        children.Each(x => clone._children.Add(x.Clone()));
      }

      return clone;
    }

    [Localizable(false)]
    public void FromXElement(XElement element)
    {
      if (element == null)
      {
        throw new ArgumentNullException("element");
      }

      if (!element.StoreChildAttribute("message", x => Text = x))
      {
        throw new InvalidDataException("Could not find a message associated with the activity node.");
      }

      if (!element.ParseChildAttribute("type", XAttributeParsers.Enumeration<StatusMessageType>(x => MessageType = x)))
      {
        throw new InvalidDataException("Could not find or parse a message type associated with the activity node.");
      }

      lock (_sync)
      {
        _children.Clear();
      }

      // The key is not serialized, so each load gets a fresh one.
      Key = Guid.NewGuid();

      element.Elements().Each(x =>
      {
        var child = new ActivityMessageNode();

        child.FromXElement(x);

        // Going through Add wires up events and bubbling, so a child's more severe type can raise
        // the type just read from XML.
        Add(child);
      });
    }

    public IEnumerator<ActivityMessageNode> GetEnumerator()
    {
      return children.GetEnumerator();
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    [Localizable(false)]
    public XElement ToXElement()
    {
      var element = new XElement(ElementTitle,
        Text.ToXAttribute("message"),
        MessageType.ToXAttribute("type")
        );

      children.Each(x => element.Add(x.ToXElement()));

      return element;
    }

    private static String GetLastDescendantText(ActivityMessageNode node)
    {
      var children = node.children;
      return children.Count > 0
        ? GetLastDescendantText(children[children.Count - 1])
        : node.Text;
    }

    private static Int32 GetLastDescendentLevel(ActivityMessageNode node, Int32 startingLevel)
    {
      var children = node.children;
      return children.Count > 0
        ? GetLastDescendentLevel(children[children.Count - 1], startingLevel + 1)
        : startingLevel;
    }

    /// <summary>
    /// The precedence is Error, Failure, Warning, Risk, Information, Retry; for example, Warning
    /// with Information gives Warning, and any pair that holds none of the first five gives Retry.
    /// </summary>
    private static StatusMessageType GetMostImportant(StatusMessageType type1, StatusMessageType type2)
    {
      if (type1 == StatusMessageType.Error || type2 == StatusMessageType.Error)
      {
        return StatusMessageType.Error;
      }
      if (type1 == StatusMessageType.Failure || type2 == StatusMessageType.Failure)
      {
        return StatusMessageType.Failure;
      }
      if (type1 == StatusMessageType.Warning || type2 == StatusMessageType.Warning)
      {
        return StatusMessageType.Warning;
      }
      if (type1 == StatusMessageType.Risk || type2 == StatusMessageType.Risk)
      {
        return StatusMessageType.Risk;
      }
      if (type1 == StatusMessageType.Information || type2 == StatusMessageType.Information)
      {
        return StatusMessageType.Information;
      }
      return StatusMessageType.Retry;
    }

    private Boolean BubbleUpChildStatus(StatusMessageType mostImportantChildStatus)
    {
      var desired = GetMostImportant(MessageType, mostImportantChildStatus);
      // The type is only ever raised, never lowered: an Information node with an Error child
      // becomes Error and returns true, while an Error node with a Warning child stays Error and
      // returns false.
      if (mostImportantChildStatus == desired && MessageType != desired)
      {
        MessageType = mostImportantChildStatus;
        Updated.Raise(this);
        return true;
      }

      return false;
    }

    private void ChangeText(String text)
    {
      Text = text;
      TextDirty = true;
    }

    private void ChildUpdated(Object sender, EventArgs eventArgs)
    {
      // Re-folds every child's type rather than just the sender's, because the sender's old type
      // is not known.
      var type = GetMostImportantChildStatus();

      if (!BubbleUpChildStatus(type))
      {
        Updated.Raise(this);
      }
    }

    private StatusMessageType GetMostImportantChildStatus()
    {
      var localChildren = children;

      // With no children, this falls back to Information.
      return localChildren.Any()
        ? localChildren.Select(x => x.MessageType).Aggregate(GetMostImportant)
        : StatusMessageType.Information;
    }
  }
}
