/*
 * A named and described group of user actions.
 */
using System.Collections.Generic;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IUserActionCategory
    {
        IEnumerable<IUserAction> Actions { get; }
        string Description { get; }
        string Name { get; }
    }
}
