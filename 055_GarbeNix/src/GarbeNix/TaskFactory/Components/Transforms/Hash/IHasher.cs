namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    /// <summary>
    /// Interface for hashing algorithms
    /// </summary>
    public interface IHasher
    {
        /// <summary>
        /// Build a hash for a byte array
        /// </summary>
        /// <param name="data">Data that is passed in; never null, as the callers always pass an array</param>
        /// <param name="bufferUsed">Number of bytes used of the data that was passed in if applicable</param>
        /// <returns></returns>
        string CreateHash(byte[] data, int bufferUsed);
    }
}
