/*
 * Writes a single carbon object; the destination is up to the implementation.
 */
namespace GarbeNix.CarbonFramework
{
    public interface IObjectWriter
    {
        void WriteObject(ICarbonObject @object);
    }
}
