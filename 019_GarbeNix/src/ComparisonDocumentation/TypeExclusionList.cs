/*
 * Wraps a required list of type names to exclude.
 */
using System;
using System.Collections.Generic;

namespace ComparisonDocumentation
{
  internal class TypeExclusionList
  {
    public IList<string> TypesToExclude { get; private set; } 
    
    public TypeExclusionList(IList<string> typesToExclude)
    {
      // A null list is refused; the given list itself is kept rather than copied.
      if (typesToExclude == null)
      {
        throw new ArgumentNullException("typesToExclude"); 
      }
      
      TypesToExclude = typesToExclude;
    }
  }
}
