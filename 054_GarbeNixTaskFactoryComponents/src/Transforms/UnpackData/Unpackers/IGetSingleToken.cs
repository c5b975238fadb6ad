/*
 * Contract for fetching one value from data by a token string.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    public interface IGetSingleToken
    {
        object GetSingleToken(string data, string token);
    }
}
