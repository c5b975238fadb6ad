/*
 * Extends SysObject with abstract read-write properties that tie an object to an assembly by id,
 * class and method, plus its null-input and execute-as settings. Nothing is implemented here, so
 * each subclass supplies the storage.
 */
using System.Diagnostics.CodeAnalysis;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;


namespace Garvibex.SchemaEngine.SchemaElements
{
    #region Using Directives

    using Generation;
    using SchemaElements.Concrete;

    #endregion

    public abstract class SysAssemblyProgrammableObject : SysObject
    {
        public abstract int AssemblyId { get; set; }
        public abstract string AssemblyClass { get; set; }
        public abstract string AssemblyMethod { get; set; }
        public abstract bool NullOnNullInput { get; set; }
        public abstract int ExecuteAsPrincipalId { get; set; }
    }
}
