/*
 * Serves as the base for entries owned by a SysAssembly. The constructor passes the assembly to
 * ClrSysEntry as the owning entry and keeps a typed copy for the Assembly property.
 */
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.SchemaElements
{
    public abstract class ClrClassSysEntry
        : ClrSysEntry
    {
        private readonly SysAssembly _assembly;

        protected ClrClassSysEntry(string name, SysAssembly assembly)
            : base(name, assembly)
        {
            _assembly = assembly;
        }


        public SysAssembly Assembly
        {
            get { return _assembly; }
        }
    }
}
