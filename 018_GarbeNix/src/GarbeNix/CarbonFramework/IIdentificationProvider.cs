/*
 * Gives each object a key and finds its counterpart in another tree.
 */
namespace GarbeNix.CarbonFramework
{
    public interface IIdentificationProvider
    {
        ICarbonObject FindEquivalentObject(ICarbonObject source, ICarbonObjectRoot targetContainer);

        string GenerateKey(ICarbonObject @object);
    }
}
