/*
 * Exposes a node's name, its parent in the name tree and a settable type name.
 */
using System.ComponentModel;

namespace GarbeNix.CarbonFramework
{
    [Localizable(false)]
    public interface ICarbonObjectNameTree
    {
        string ObjectName { get; }

        ICarbonObjectNameTree ObjectParent { get; }

        string ObjectType { get; set; }
    }
}
