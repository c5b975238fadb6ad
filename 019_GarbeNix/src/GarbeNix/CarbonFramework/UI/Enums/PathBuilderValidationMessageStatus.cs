namespace GarbeNix.CarbonFramework.UI.Enums
{
    /// <summary>
    /// Validation message status of PathBuilder
    /// </summary>
    public enum PathBuilderValidationMessageStatus
    {
        /// <summary>
        /// Success validation message status
        /// </summary>
        Success,
        
        /// <summary>
        /// Failure validation message status
        /// </summary>
        Failure,
        
        /// <summary>
        /// Error message status for parser
        /// </summary>
        SyntaxError
    }
}
