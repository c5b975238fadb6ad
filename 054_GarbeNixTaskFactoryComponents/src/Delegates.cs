namespace GarbeNix.TaskFactory.Components
{
    using System.Threading.Tasks;

    /// <summary>
    /// Delegates
    /// </summary>
    public static class Delegates
    {
        #region Delegates

        /// <summary>
        /// Component fire information
        /// </summary>
        /// <param name="informationCode">The inforamtion code</param>
        /// <param name="subComponent">The sub component</param>
        /// <param name="description">The description</param>
        public delegate void ComponentFireInformation(int informationCode, string subComponent, string description);

        #endregion
    }
}
