/*
 * Wraps a composable factory of provider entries, exposing its entries, search path and
 * composition, and creates provider sets by finding an entry through its unique id. AddEntry
 * recomposes from the current entries with the new one appended. Creation throws when no entry
 * matches, while lookup returns null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Composition;

namespace CarbonComparison
{
  internal class CarbonProviderEntryFactory
    :
      ComposableFactory<ICarbonProviderEntry>
  {
    public CarbonProviderEntryFactory()
    {
    }

    public IEnumerable<ICarbonProviderEntry> AllEntries
    {
      get { return base.Entries; }
    }

    /// <summary>
    /// The folder searched for provider assemblies; CarbonProviderSetManager sets it.
    /// </summary>
    public new string CustomSearchPath
    {
      get { return base.CustomSearchPath; }
      set { base.CustomSearchPath = value; }
    }

    /// <summary>
    /// Adds an entry to the composed ones.
    /// </summary>
    public void AddEntry(ICarbonProviderEntry entry)
    {
      // Each call rebuilds the composition from the existing entries plus this one; duplicates are
      // not filtered out here.
      ComposeFrom(base.Entries.Concat(new[] { entry }));
    }

    /// <summary>
    /// Uses the given entries instead of searching the folder.
    /// </summary>
    public new void ComposeFrom(IEnumerable<ICarbonProviderEntry> entries)
    {
      base.ComposeFrom(entries);
    }

    public ICarbonProviderSet CreateProviderSetById
      (Guid providerUniqueId,
      GarbeNix.Common.Options.IOptionGroup creationProperties)
    {
      var entry
        = FindEntryById(providerUniqueId);
      if (entry != null)
        return entry.CreateProviderSet
          (creationProperties);
      // A missing id ends in an exception rather than a null result, unlike FindEntryById.
      throw new InvalidOperationException
        (string.Format(System.Globalization.CultureInfo.CurrentCulture,
          "A provider with the unique identifier '{0}' could not be found.",
          providerUniqueId));
    }

    public ICarbonProviderEntry FindEntryById
      (Guid providerEntryUniqueId)
    {
      // If several entries share an id, the first one wins; null when none match.
      return base.Entries.FirstOrDefault(x => x.UniqueId == providerEntryUniqueId);
    }
  }
}
