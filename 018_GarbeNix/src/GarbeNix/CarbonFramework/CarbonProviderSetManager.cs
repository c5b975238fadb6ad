using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Options;
using GarbeNix.UI.Extensibility.Reporting;
using System.Linq;
using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
  /// <summary>
  /// Provides a means for client code to deal with Carbon provider implementations.
  /// </summary>
  /// <design>
  /// <para>
  /// This class can act as the primary method for initializing the Carbon framework and for
  /// creating instances of <see cref="ICarbonProviderSet">ICarbonProviderSet</see> representing
  /// the types of Carbon trees that the framework should be able to create.
  /// </para>
  /// <para>
  /// This class must be initialized before being used.  Though client code is 
  /// not explicitly required to call <see cref="Initialize">Initialize()</see>, 
  /// exceptions will result if client code calls any CarbonProviderSetManager member other than
  /// <see cref="Initialize">Initialize</see> before calling 
  /// the Initialize method.  The follwing client code would result in the appropriate error:
  /// <code language="cs">
  ///   var entries = CarbonProviderSetManager.ProviderEntries;
  ///   entries.First().CreateProviderSet(options);
  /// </code>
  /// The Initialize method has no side affect if it is called more than once.
  /// </para>
  /// </design>
  [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
    Justification = "Heavily used by external API, a breakup may come as we expand the framework.")]
  public static class CarbonProviderSetManager
  {
    #region Entry Control

    /// <summary>
    /// Stays null until Initialize, LoadFromCustomSearchPath or ComposeFrom runs; members that read
    /// it either return an empty or null result or throw when it is still null.
    /// </summary>
    private static CarbonProviderEntryFactory _factory;

    /// <summary>
    /// Allows the client code to add an <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>
    /// to the list of available entries.
    /// </summary>
    /// <param name="entry">The entry to add.</param>
    public static void AddProviderEntry
      (ICarbonProviderEntry entry)
    {
      // Throws a NullReferenceException if called before the factory has been created, because no
      // null check is made here.
      _factory.AddEntry(entry);
    }

    #endregion

    #region Public Member(s)

    /// <summary>
    /// Read once when the type is first used, so a change to the folder while the process is
    /// running is not seen.
    /// </summary>
    private static readonly string _applicationDataPath
      = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

    private static readonly Guid CarbonFrameworkFeatureId = new Guid("72D16B5F-CBA0-4E04-AA66-63CB2BBED336");

    /// <summary>
    /// Guards creation and replacement of the factory; the read paths do not take this lock.
    /// </summary>
    private static readonly object _syncRoot = new object();

    /// <summary>
    /// Gets the path to the folder containing all of the user's core settings.
    /// </summary>
    public static string CoreStoragePath
    {
      get
      {
        // Built by concatenation, so the result always ends with a backslash.
        return _applicationDataPath + @"\GarbeNix\Carbon\";
      }
    }

    /// <summary>
    /// Gets the enumeration of all the currently available <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>
    /// instances.
    /// </summary>
    public static IEnumerable<ICarbonProviderEntry> ProviderEntries
    {
      get
      {
        // Returns an empty enumeration rather than throwing when the manager has not been
        // initialized.
        if (_factory == null) return Enumerable.Empty<ICarbonProviderEntry>();
        return _factory.AllEntries;
      }
    }

    /// <summary>
    /// Creates an <see cref="ICarbonProviderSet">ICarbonProviderSet</see> for the provider
    /// specified by the given unique identifer.
    /// </summary>
    /// <param name="providerUniqueId">The unique identifier of the provider for whom an
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> is to be created.</param>
    /// <param name="creationProperties">The options to be given to the
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> to allow it to configure
    /// itself correctly.</param>
    /// <returns>An initialized <see cref="ICarbonProviderSet">ICarbonProviderSet</see>.</returns>
    [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
      MessageId = "ICarbonProviderSet", Justification = "Spelling is correct.")]
    public static ICarbonProviderSet Create
      (Guid providerUniqueId, IOptionGroup creationProperties)
    {
      // Checked before the usage checkpoint so that no usage is recorded for a call that cannot
      // succeed.
      if (_factory == null)
        throw new InvalidOperationException
          ("Initialize must be called before creating any ICarbonProviderSet instances.");
      // The checkpoint is recorded before the lookup, so an unknown identifier is still recorded
      // even though the next call throws.
      UsageReportManager.RegisterFeatureCheckpoint
        (CarbonFrameworkFeatureId, providerUniqueId.ToString("D"));
      return _factory.CreateProviderSetById
        (providerUniqueId, creationProperties);
    }

    /// <summary>
    /// Attempts to find a <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see> instance
    /// with the specified unique id.
    /// </summary>
    /// <param name="providerEntryUniqueId">The unique id of the desired
    /// <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>.</param>
    /// <returns>
    /// If no <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see> exists with the specified
    /// unique id then null (Nothing in Visual Basic) is returned. Otherwise the located
    /// <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>
    /// is returned.
    /// <para>If the manager has not been initialized, then null (Nothing) will be
    /// returned - no exceptions will be thrown.</para>
    /// </returns>
    public static ICarbonProviderEntry FindById
      (Guid providerEntryUniqueId)
    {
      return _factory == null
        ? null : _factory.FindEntryById(providerEntryUniqueId);
    }

    /// <summary>
    /// Gets the compatibility group identifier for the specified provider.
    /// Code should be aware of the ID and be able to allow the named provider to
    /// finish off work involving the specified provider.
    /// </summary>
    /// <param name="providerEntryUniqueId">The unique identifier of the desired
    /// <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>.</param>
    /// <returns>The compatibility group identifier for the specified provider.</returns>
    /// <remarks>
    /// <para>If no provider entry can be found with a unique identifier that matches
    /// <paramref name="providerEntryUniqueId">providerEntryUniqueId</paramref>, then
    /// <see cref="Guid.Empty">Guid.Empty</see> is returned.</para>
    /// </remarks>
    public static Guid GetCompatibilityGroupId
      (Guid providerEntryUniqueId)
    {
      // Well-known providers are consulted first and take precedence over composed entries, so
      // they resolve even before Initialize has been called.
      var detail = WellKnownRegister.Providers.For(providerEntryUniqueId);
      if (detail != null) return detail.CompatibilityGroupId;
      var entry = FindById(providerEntryUniqueId);
      // Guid.Empty here means either that no entry matched or that the manager has not been
      // initialized.
      return entry == null ? Guid.Empty : entry.CompatibilityGroupId;
    }

    /// <summary>
    /// Returns the consumer facing name for the specified provider.
    /// </summary>
    /// <param name="providerEntryUniqueId">The unique identifier of the desired
    /// <see cref="ICarbonProviderEntry">ICarbonProviderEntry</see>.</param>
    /// <returns>The descriptive name of the specified provider.</returns>
    public static string GetDescriptiveName
      (Guid providerEntryUniqueId)
    {
      var detail = WellKnownRegister.Providers.For(providerEntryUniqueId);
      if (detail != null) return detail.DescriptiveName;
      var entry = FindById(providerEntryUniqueId);
      // Unknown providers and an uninitialized manager both yield an empty string rather than
      // null.
      return entry == null ? string.Empty : entry.DescriptiveName;
    }

    /// <summary>
    /// Performs one time initialization for the Carbon framework.  Client code is not
    /// required to call this method before using the framework, but doing so allows
    /// the initialization code to control when that work is performed.  If not called by
    /// client code, the first call to any member that needs initialization will perform
    /// the initialization.
    /// </summary>
    public static void Initialize
      ()
    {
      lock (_syncRoot)
      {
        // Only the first call creates a factory; later calls leave any composed or custom-path
        // factory in place.
        if (_factory != null) return;
        _factory = new CarbonProviderEntryFactory();
      }
    }

    /// <summary>
    /// Performs one-time initialization for the Carbon framework allowing the framework
    /// to provide custom CarbonProviderSet instances.
    /// </summary>
    /// <param name="directoryName">
    /// <para>The path containing providers to replace defaults in the Carbon framework.</para>
    /// </param>
    /// <exception cref="ArgumentNullException">Thrown if
    /// <paramref name="directoryName">directoryName</paramref> is null or empty.</exception>
    /// <exception cref="System.IO.DirectoryNotFoundException">Thrown if the specified directory
    /// cannot be found.</exception>
    public static void LoadFromCustomSearchPath(string directoryName)
    {
      if (string.IsNullOrEmpty(directoryName))
        throw new ArgumentNullException("directoryName");
      // The directory is checked before the lock is taken, so it may be removed before the factory
      // uses it.
      if (!System.IO.Directory.Exists(directoryName))
        throw new System.IO.DirectoryNotFoundException();

      lock (_syncRoot)
      {
        // Replaces any existing factory unconditionally, which discards entries that were added or
        // composed earlier.
        _factory = null;
        _factory = new CarbonProviderEntryFactory { CustomSearchPath = directoryName };
      }
    }

    /// <summary>
    /// Gets an enumeration of provider entries that share the compatibility group of
    /// the specified entry.
    /// </summary>
    /// <param name="entry">The entry
    /// for which to return a list of compatible entries.</param>
    /// <returns>An enumeration of provider entries that are compatible with the
    /// specified entry.</returns>
    public static IEnumerable<ICarbonProviderEntry> ProviderEntriesCompatibleWith
      (ICarbonProviderEntry entry)
    {
      if (_factory == null) return Enumerable.Empty<ICarbonProviderEntry>();
      // The query is deferred, so it reflects the factory's entries at enumeration time. A null
      // entry throws only when the result is enumerated.
      return _factory.AllEntries.Where
        (x => x.CompatibilityGroupId == entry.CompatibilityGroupId);
    }

    #endregion

    /// <summary>
    /// Discards the current provider entries so that the framework must be initialized again.
    /// </summary>
    internal static void Cleardown()
    {
      lock (_syncRoot)
      {
        _factory = null;
      }
    }

    /// <summary>
    /// Initializes the framework if needed and composes it from the given entries.
    /// </summary>
    /// <param name="entries">The entries to compose from.</param>
    internal static void ComposeFrom(IEnumerable<ICarbonProviderEntry> entries)
    {
      if (entries == null)
        throw new ArgumentNullException("entries");
      // Initialize keeps an existing factory, so repeated calls add to the same factory instead of
      // replacing it.
      Initialize();
      _factory.ComposeFrom(entries);
    }
  }
}
