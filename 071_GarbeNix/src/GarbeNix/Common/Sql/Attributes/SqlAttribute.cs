using System;
using System.ComponentModel;

namespace GarbeNix.Common.Sql.Attributes
{
    /// <summary>
    /// SqlAttribute is used in conjunction with the SQL execution enumerations in the GarbeNix.Common.Sql.Execution namespace.
    /// 
    /// It is use to override an enum's ToString() equivelant. 
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
    public sealed class SqlAttribute : DescriptionAttribute
    {
        /// <summary>
        /// Default attribute constructor which initializes the internal DescriptionAttribute object.
        /// </summary>
        /// <param name="description"></param>
        public SqlAttribute([Localizable(false)] string description) : base(description) { }
    }
}
