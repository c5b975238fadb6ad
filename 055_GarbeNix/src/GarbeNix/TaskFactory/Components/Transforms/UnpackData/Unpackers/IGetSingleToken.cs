namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// Interface for getting a single token
    /// </summary>
    public interface IGetSingleToken
    {
        /// <summary>
        /// Get a single token
        /// </summary>
        /// <param name="data"></param>
        /// <param name="token"></param>
        /// <returns></returns>
        object GetSingleToken(string data, string token);
    }
}
