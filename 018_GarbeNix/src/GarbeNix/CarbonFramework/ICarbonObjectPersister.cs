/*
 * Loads a whole object tree as its root, or saves a single object.
 */
namespace GarbeNix.CarbonFramework
{
    public interface ICarbonObjectPersister
    {
        ICarbonObjectRoot Load();

        void Save(ICarbonObject @object);
    }
}
