using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// Interface for object unpackers
    /// </summary>
    public interface IJsonObjectUnpacker
    {
        /// <summary>
        /// Unpack data based on
        /// </summary>
        /// <param name="packedData"></param>
        /// <returns></returns>
        List<Dictionary<string, object>> UnpackData(JObject packedData);

        /// <summary>
        /// Unpack data based on
        /// </summary>
        /// <param name="packedData"></param>
        /// <returns></returns>
        List<Dictionary<string, object>> UnpackData(JArray packedData);
    }
}
