/*
 * Unpacks parsed JSON, either an object or an array, into rows of column-name-to-value
 * dictionaries.
 */
using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    public interface IJsonObjectUnpacker
    {
        List<Dictionary<string, object>> UnpackData(JObject packedData);

        List<Dictionary<string, object>> UnpackData(JArray packedData);
    }
}
