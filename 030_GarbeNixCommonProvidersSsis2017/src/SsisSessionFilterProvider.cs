/*
 * Builds a slash-separated alternate path for a Carbon object from its parent chain. A parentless
 * object gets null and a direct child of the root gets "/.". Deeper objects get the encapsulated
 * names from the second level down, so for root > A > B the path of B is "/B" and A's name is left
 * out.
 */
using System;
using System.ComponentModel;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssis2017
{
    [Localizable(false)]
    public class SsisSessionFilterProvider : SessionFilterProvider
    {
        protected override string GetAlternatePath(ICarbonObject @object)
        {
            if (@object == null)
                throw new ArgumentNullException("object");

            if (@object.ObjectParent == null)
                return null;

            if (@object.ObjectParent.ObjectParent == null)
                return "/.";

            return GetNonRootObjectPath(@object);
        }

        private static string GetNonRootObjectPath(ICarbonObjectNameTree @object)
        {
            // Recursion ends at a child of the root and contributes nothing, which is why the
            // first level's name never appears in the path.
            if (@object.ObjectParent?.ObjectParent == null)
                return string.Empty;

            return GetNonRootObjectPath(@object.ObjectParent) + "/" +
                ObjectPathResolver.GetEncapsulatedObjectName(@object.ObjectName);
        }
    }
}
