namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Custom Delegates used an interfaces
    /// </summary>
    public static class Delegates
    {
        /// <summary>
        /// Delegate for components to reference when firing component information
        /// </summary>
        /// <param name="informationCode"></param>
        /// <param name="subComponent"></param>
        /// <param name="description"></param>
        public delegate void ComponentFireInformation(int informationCode, string subComponent, string description);
    }
}
