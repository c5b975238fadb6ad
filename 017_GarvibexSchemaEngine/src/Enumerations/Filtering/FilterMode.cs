/*
 * How filter conditions combine: And, Or, or Xor, whose display text is "Exclusive or".
 */
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    public enum FilterMode
    {
        [Description("And")]
        And,
        [Description("Or")]
        Or,
        [Description("Exclusive or")]
        Xor
    }
}
