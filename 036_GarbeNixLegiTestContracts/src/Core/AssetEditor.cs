using System;
using System.Windows.Controls;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.UI.Helper;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using ValidationResult = GarbeNix.Common.Wrappers.ValidationResult;

namespace GarbeNix.LegiTest.Contracts.Core
{
  /// <summary>
  /// Base class for all test asset editors.
  /// </summary>
  public abstract class AssetEditor : UserControl, ITestItemEditor
  {
    /// <summary>
    /// The suite is required and set once in the constructor; the asset may be null.
    /// </summary>
    private ITestSuite suite;
    private ITestAsset asset;
    private readonly IDispatcher dispatcher;

    /// <summary>
    /// Sets the untyped asset.
    /// </summary>
    /// <param name="asset">The asset.</param>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Untyped", Justification = "Is correct.")]
    protected abstract void SetUntypedAsset(ITestAsset asset);

    /// <summary>
    /// Commits the specified on complete.
    /// </summary>
    /// <param name="onComplete">The on complete.</param>
    protected abstract void Commit(Action<IValidationResult> onComplete);

    /// <summary>
    /// Initializes a new instance of the <see cref="AssetEditor"/> class.
    /// </summary>
    /// <param name="suite">The test suite.</param>
    protected AssetEditor(ITestSuite suite)
    {
      // This check runs before any field is assigned, so the two-argument constructor also rejects
      // a null suite first.
      if (suite == null)
        throw new ArgumentNullException("suite");

      Suite = suite;
      // The default wraps this control's own WPF Dispatcher; the injected overload overwrites it
      // after this chained call.
      dispatcher = new DispatcherWrapper(Dispatcher);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="AssetEditor"/> class with the specified dispatcher.
    /// </summary>
    /// <param name="suite">The test suite.</param>
    /// <param name="dispatcher">The dispatcher.</param>
    protected internal AssetEditor(ITestSuite suite, IDispatcher dispatcher) :
      this(suite)
    {
      if (dispatcher == null)
        throw new ArgumentNullException("dispatcher");
      this.dispatcher = dispatcher;
    }

    /// <summary>
    /// Gets the test suite.
    /// </summary>
    protected ITestSuite Suite
    {
      get
      {
        return this.suite;
      }
      private set
      {
        this.suite = value;
      }
    }

    /// <summary>
    /// Sets the editable item.
    /// </summary>
    /// <param name="item">The item.</param>
    public void SetEditableItem(IInstantiableComponent item)
    {
      // A non-asset item becomes null, which clears the editor instead of throwing.
      SetEditableAsset(item as ITestAsset);
    }

    /// <summary>
    /// Commits this instance.
    /// </summary>
    /// <param name="onComplete">The on complete.</param>
    public void Commit(Action<bool> onComplete)
    {
      // Adapts the bool callback to the validation-result form; Raise is called even when no
      // callback is given.
      Commit(x => onComplete.Raise(x.IsValid));
    }

    /// <summary>
    /// Raises the commit required.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Event raising method.")]
    protected void RaiseCommitRequired()
    {
      // Deferred through the dispatcher so that the commit runs after the current UI event. The
      // asset is marked dirty only if validation passes, and it is read when the callback runs,
      // not when it is queued.
      DispatcherWrapper.BeginInvoke(() =>
      {
        Commit(x =>
        {
          if (x.IsValid)
            this.asset.SetDirty();
        });
      }
      );
    }

    /// <summary>
    /// Sets the editable asset.
    /// </summary>
    /// <param name="asset">The asset.</param>
    public void SetEditableAsset(ITestAsset asset)
    {
      // Stored before SetUntypedAsset so that RaiseCommitRequired sees the same asset the subclass
      // receives.
      this.asset = asset;
      SetUntypedAsset(asset);
    }

    /// <summary>
    /// Gets the dispatcher wrapper.
    /// </summary>
    protected IDispatcher DispatcherWrapper
    {
      get
      {
        return this.dispatcher;
      }
    }
  }

  /// <summary>
  /// Base class for all typed test asset editors.
  /// </summary>
  [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification = "Reviewed.")]
  public abstract class AssetEditor<T> : AssetEditor where T : class, ITestAsset
  {
    private T typedAsset;

    /// <summary>
    /// Commits the typed asset.
    /// </summary>
    protected abstract void CommitTypedAsset();

    /// <summary>
    /// Sets the typed asset.
    /// </summary>
    /// <param name="asset">The asset.</param>
    protected abstract void SetTypedAsset(T asset);

    /// <summary>
    /// Initializes a new instance of the <see cref="AssetEditor&lt;T&gt;"/> class.
    /// </summary>
    /// <param name="suite">The suite.</param>
    protected AssetEditor(ITestSuite suite) :
      base(suite)
    {
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="AssetEditor&lt;T&gt;"/> class with the specified dispatcher.
    /// </summary>
    /// <param name="suite">The suite.</param>
    /// <param name="dispatcher">The dispatcher.</param>
    protected internal AssetEditor(ITestSuite suite, IDispatcher dispatcher) :
      base(suite, dispatcher)
    {
    }

    /// <summary>
    /// Gets the asset.
    /// </summary>
    protected T Asset
    {
      get
      {
        return this.typedAsset;
      }
      private set
      {
        this.typedAsset = value;
      }
    }

    /// <summary>
    /// Sets the untyped asset.
    /// </summary>
    /// <param name="asset">The asset.</param>
    protected sealed override void SetUntypedAsset(ITestAsset asset)
    {
      // Cleared first so that a wrong-type or null asset leaves Asset null, and Commit then
      // reports invalid.
      this.Asset = null;
      var typedAsset = asset as T;
      if (typedAsset != null)
      {
        SetTypedAsset(typedAsset);
        // Assigned only after SetTypedAsset returns, so Asset still reads null inside that
        // override.
        this.Asset = typedAsset;
      }
    }

    /// <summary>
    /// Commits the specified on complete.
    /// </summary>
    /// <param name="onComplete">The on complete.</param>
    protected override void Commit(Action<IValidationResult> onComplete)
    {
      if (onComplete == null)
        throw new ArgumentNullException("onComplete");

      // No asset means CommitTypedAsset is never called, and the result is invalid.
      if (Asset == null)
      {
        onComplete(ValidationResult.Invalid("No asset supplied"));
        return;
      }

      CommitTypedAsset();
      onComplete(ValidationResult.Valid);
    }
  }
}
