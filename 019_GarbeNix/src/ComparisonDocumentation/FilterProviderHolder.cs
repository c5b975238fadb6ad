/*
 * Holds one IFilterProvider, checked once at construction.
 */
using System;
using GarbeNix.CarbonFramework;

namespace ComparisonDocumentation
{
  internal class FilterProviderHolder
  {
    public IFilterProvider FilterProvider { get; private set; }

    public FilterProviderHolder(IFilterProvider filterProvider)
    {
      // Null is refused here, so FilterProvider is never null afterwards.
      if (filterProvider == null)
      {
        throw new ArgumentNullException("filterProvider");
      }      
      FilterProvider = filterProvider;
    }
  }
}
