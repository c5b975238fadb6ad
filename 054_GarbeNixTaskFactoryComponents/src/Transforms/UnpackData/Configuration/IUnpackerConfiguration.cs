/*
 * Contract for an unpack configuration: maps buffer and input column indexes, supplies the
 * unpacker, and returns a validation string.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    public interface IUnpackerConfiguration
    {
        Dictionary<string, int> GetBufferIndexes();

        Dictionary<int, int> GetIncludedInputIndexes();

        IUnpacker GetUnpacker();

        string Validate();
    }
}
