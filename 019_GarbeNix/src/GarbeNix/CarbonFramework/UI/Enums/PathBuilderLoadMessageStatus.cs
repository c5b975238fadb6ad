namespace GarbeNix.CarbonFramework.UI.Enums
{
    /// <summary>
    /// Load message status of PathBuilder
    /// </summary>
    public enum PathBuilderLoadMessageStatus
    {
        /// <summary>
        /// Success load message status
        /// </summary>
        Success,
        
        /// <summary>
        /// Failure load message status
        /// </summary>
        Failure
    }
}
