namespace GarbeNix.CarbonFramework.UI.Enums
{
    /// <summary>
    /// Padding of PathBuilderElements
    /// </summary>
    public enum PathElementPadding
    {
        /// <summary>
        /// No padding
        /// </summary>
        None, 
        
        /// <summary>
        /// Left padding
        /// </summary>
        Left, 
        
        /// <summary>
        /// Right padding
        /// </summary>
        Right, 
        
        /// <summary>
        /// Left and right padding
        /// </summary>
        Both
    }
}
