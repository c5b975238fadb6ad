using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    /// <summary>
    /// Interface for dealing with unpacking packed data
    /// </summary>
    public interface IUnpacker
    {
        /// <summary>
        /// Unpack packed data into a string dictionary representing a row
        /// </summary>
        /// <param name="packedData"></param>
        /// <returns></returns>
        List<Dictionary<string, object>> UnpackData(string packedData);
    }
}
