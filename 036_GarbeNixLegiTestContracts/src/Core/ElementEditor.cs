using System;
using System.Windows.Controls;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Helper;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Contracts.Core
{
  /// <summary>
  /// Base class for all element editors.
  /// </summary>
  public abstract class ElementEditor : UserControl, ITestItemEditor
  {
    /// <summary>
    /// The element may be null after SetEditableItem is given a non-element.
    /// </summary>
    private IEditableElement element;
    private IDispatcher dispatcher;

    /// <summary>
    /// Sets the editable parameters.
    /// </summary>
    /// <param name="editableParameters">The editable parameters.</param>
    protected abstract void SetEditableParameters(IOptionGroup editableParameters);

    /// <summary>
    /// Commits the specified on complete.
    /// </summary>
    /// <param name="onComplete">The on complete.</param>
    protected abstract void Commit(Action<IValidationResult> onComplete);

    /// <summary>
    /// Initializes a new instance of the <see cref="ElementEditor"/> class.
    /// </summary>
    protected ElementEditor()
    {
      // Wraps this control's own Dispatcher; the other constructor takes an injected one, which
      // makes the UI-thread scheduling replaceable.
      DispatcherWrapper = new DispatcherWrapper(Dispatcher);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="ElementEditor"/> class with the specified dispatcher.
    /// </summary>
    /// <param name="dispatcher">The dispatcher.</param>
    protected internal ElementEditor(IDispatcher dispatcher)
    {
      if (dispatcher == null)
        throw new ArgumentNullException("dispatcher");
      DispatcherWrapper = dispatcher;
    }

    /// <summary>
    /// Gets the edited element.
    /// </summary>
    protected IEditableElement Element
    {
      get
      {
        return this.element;
      }
      private set
      {
        this.element = value;
      }
    }

    /// <summary>
    /// Raises the commit required.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Event raising method.")]
    protected void RaiseCommitRequired()
    {
      DispatcherWrapper.BeginInvoke(() =>
      {
        Commit(x =>
        {
          // Element is read when the callback runs, so it reflects any element set since the
          // commit was queued.
          if (x.IsValid)
            Element.SetDirty();
        });
      }
      );
    }

    /// <summary>
    /// Sets the editable item.
    /// </summary>
    /// <param name="item">The item.</param>
    public void SetEditableItem(IInstantiableComponent item)
    {
      // A non-element item becomes null, which clears the editor.
      SetEditableElement(item as IEditableElement);
    }

    /// <summary>
    /// Commits this instance.
    /// </summary>
    /// <param name="onComplete">The on complete.</param>
    public void Commit(Action<bool> onComplete)
    {
      Commit(x => onComplete.Raise(x.IsValid));
    }

    /// <summary>
    /// Sets the editable element.
    /// </summary>
    /// <param name="element">The element.</param>
    public void SetEditableElement(IEditableElement element)
    {
      Element = element;
      // A null element passes null parameters, so subclasses must handle null.
      SetEditableParameters(Element?.CreationParameters);
    }

    protected IDispatcher DispatcherWrapper
    {
      get
      {
        return this.dispatcher;
      }
      private set
      {
        this.dispatcher = value;
      }
    }
  }
}
