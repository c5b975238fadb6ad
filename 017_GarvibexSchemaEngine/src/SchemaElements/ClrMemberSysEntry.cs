/*
 * Serves as the base for entries owned by a SysAssemblyType. The constructor passes that type to
 * ClrSysEntry as the owning entry and keeps a typed copy for AssemblyType.
 */
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.SchemaElements
{
    public abstract class ClrMemberSysEntry
        : ClrSysEntry
    {
        private readonly SysAssemblyType _clrType;

        protected ClrMemberSysEntry(string name, SysAssemblyType type)
            : base(name, type)
        {
            _clrType = type;
        }


        public SysAssemblyType AssemblyType
        {
            get { return _clrType; }
        }
    }
}
