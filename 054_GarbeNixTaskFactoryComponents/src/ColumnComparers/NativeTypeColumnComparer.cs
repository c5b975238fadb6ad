namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
    using System.ComponentModel;

    /// <summary>
    /// The type encapsulation for the ColumnComparer object.  
    /// Each child of this class has specific comparison logic for a certain type based on 
    /// the hint given in the constructor.
    /// 
    /// Differences from base ColumnComparer object:
    ///  1) Value comparison utilizes CompareTo method for primitive types, and .Equals for reference types (string)
    /// </summary>
    [Localizable(false)]
    public abstract class NativeTypeColumnComparer : ColumnComparer
    {
        /// <summary>
        /// The name is kept exactly as given, not normalised, so it may differ in case from the
        /// factory's keys.
        /// </summary>
        private readonly string _typeName;
        
        /// <summary>
        /// Gets the name of the type.
        /// </summary>
        /// <value>
        /// The name of the type.
        /// </value>
        public string TypeName
        {
            get { return _typeName; }
        }

        /// <summary>
        /// Protected ctor so nobody is allowed to construct an instance 
        /// of this class except children.
        /// </summary>
        /// <param name="sourceFieldIndex">The source field index.</param>
        /// <param name="targetFieldIndex">The target field index.</param>
        /// <param name="typeName">Name of the type.</param>
        protected NativeTypeColumnComparer(int sourceFieldIndex, int targetFieldIndex, string typeName)
            : base(sourceFieldIndex, targetFieldIndex)
        {
            // The type name is stored for callers and is not used in the comparison itself.
            _typeName = typeName;
        }
    }
}
