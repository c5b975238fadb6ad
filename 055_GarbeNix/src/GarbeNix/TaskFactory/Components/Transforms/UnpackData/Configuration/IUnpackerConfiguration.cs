using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration
{
    /// <summary>
    /// Unpacker configuration
    /// </summary>
    public interface IUnpackerConfiguration
    {
        /// <summary>
        ///     Indexes of the output buffer rows
        /// </summary>
        /// <returns></returns>
        Dictionary<string, int> GetBufferIndexes();

        /// <summary>
        ///     Indexes of the input buffer rows
        /// </summary>
        /// <returns></returns>
        Dictionary<int, int> GetIncludedInputIndexes();

        /// <summary>
        /// Return unpacker
        /// </summary>
        /// <returns></returns>
        IUnpacker GetUnpacker();

        /// <summary>
        /// Validate Configuration
        /// </summary>
        /// <returns></returns>
        string Validate();
    }
}
