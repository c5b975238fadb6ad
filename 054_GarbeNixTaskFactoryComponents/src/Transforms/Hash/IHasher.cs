/*
 * Produces a hash string from a byte array and a used length.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    public interface IHasher
    {
        string CreateHash(byte[] data, int bufferUsed);
    }
}
