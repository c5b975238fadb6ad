namespace GarbeNix.CarbonFramework.UI.Enums
{
    /// <summary>
    /// Action for PathBuilderButtons
    /// </summary>
    public enum PathBuilderButtonAction
    {
        /// <summary>
        /// Ok action
        /// </summary>
        Ok, 
        
        /// <summary>
        /// Cancel action
        /// </summary>
        Cancel
    }
}
