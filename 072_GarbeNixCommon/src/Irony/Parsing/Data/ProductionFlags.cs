/*
 * Combinable production flags; for example, HasTerminals | IsEmpty is 0x0A.
 */
using GarbeNix.Common.Irony.Parsing.Grammar;

namespace GarbeNix.Common.Irony.Parsing.Data
{
  [System.Flags]
  public enum ProductionFlags {
    None = 0,
    HasTerminals = 0x02,
    IsError = 0x04,
    IsEmpty = 0x08,
  }
}
