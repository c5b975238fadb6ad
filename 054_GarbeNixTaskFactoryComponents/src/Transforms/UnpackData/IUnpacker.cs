/*
 * Turns one packed string into rows, each a column-name-to-value dictionary.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    public interface IUnpacker
    {
        List<Dictionary<string, object>> UnpackData(string packedData);
    }
}
