/*
 * Tree root that adds child indexing and lookup by key, both driven by an identification provider,
 * plus a provider-set identifier.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.CarbonFramework
{
    public interface ICarbonObjectRoot : ICarbonObject, ICollection<ICarbonObject>
    {
        Guid OriginalProviderSetUniqueId { get; }

        ICarbonObject GetObjectByKey(string key, IIdentificationProvider identificationProvider);

        void IndexChildObjects(IIdentificationProvider identificationProvider);
    }
}
