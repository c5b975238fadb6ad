namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System;
  using System.Windows.Media;

  using GalaSoft.MvvmLight.Command;

  using GarbeNix.LegiTest.Contracts.Core;

  /// <summary>
  /// Internal container for wizard factories added to the App
  /// </summary>
  public class WizardFactoryContainer
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="WizardFactoryContainer"/> class.
    /// </summary>
    /// <param name="action">The action.</param>
    /// <exception cref="System.ArgumentNullException">action</exception>
    private WizardFactoryContainer(Action action)
    {
      // Every public constructor chains here first, so the action is validated before the name or
      // factory is checked.
      if (action == null)
      {
        throw new ArgumentNullException("action");
      }

      this.Action = action;
      // The command wraps the same action, so invoking Command or calling Action directly runs
      // identical code.
      this.Command = new RelayCommand(this.Action);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="WizardFactoryContainer"/> class.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <param name="action">The action.</param>
    /// <exception cref="System.ArgumentNullException">name or action</exception>
    public WizardFactoryContainer(string name, Action action)
      : this(action)
    {
      // Name is checked after the chained constructor has already stored the action and command; a
      // failure here still throws, so no half-built instance escapes.
      if (string.IsNullOrEmpty(name))
      {
        throw new ArgumentNullException("name");
      }

      this.Name = name;
      // Entries created from a plain name have no icon; Geometry.Empty keeps IconGeometry non-null
      // for bindings.
      this.IconGeometry = Geometry.Empty;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="WizardFactoryContainer"/> class.
    /// </summary>
    /// <param name="factory">The factory.</param>
    /// <param name="action">The action.</param>
    /// <exception cref="System.ArgumentNullException">factory or action</exception>
    public WizardFactoryContainer(ITestSuiteWizardFactory factory, Action action)
      : this(action)
    {
      if (factory == null)
      {
        throw new ArgumentNullException("factory");
      }

      // The display name comes from the factory's own ToString, so changing that override changes
      // the text shown for this entry.
      this.Name = factory.ToString();
      // The icon is taken as given from the factory and may be null, unlike the name-only
      // constructor.
      this.IconGeometry = factory.IconGeometry;
    }

    /// <summary>
    /// Gets the name.
    /// </summary>
    /// <value>
    /// The name.
    /// </value>
    public string Name { get; private set; }

    /// <summary>
    /// Gets the icon geometry.
    /// </summary>
    /// <value>
    /// The icon geometry.
    /// </value>
    public Geometry IconGeometry { get; private set; }

    /// <summary>
    /// Gets the command.
    /// </summary>
    /// <value>
    /// The command.
    /// </value>
    public RelayCommand Command { get; private set; }

    /// <summary>
    /// Gets the action.
    /// </summary>
    /// <value>
    /// The action.
    /// </value>
    public Action Action { get; private set; }

    /// <summary>
    /// Returns a <see cref="System.String" /> that represents this instance.
    /// </summary>
    /// <returns>
    /// A <see cref="System.String" /> that represents this instance.
    /// </returns>
    public override string ToString()
    {
      return this.Name;
    }
  }
}
