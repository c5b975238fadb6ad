/*
 * Declares the contract for turning a packed response string into rows of named values by path
 * queries, and for reading one value by a path.
 */
namespace GarbeNix.Common.Rest
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    public interface IUnpacker
    {
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        [SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        IList<Dictionary<string, object>> UnpackData(Dictionary<string, string> queries, string rootElement, string packedData);

        object GetSingleValue(string data, string tokenPath);
    }
}
