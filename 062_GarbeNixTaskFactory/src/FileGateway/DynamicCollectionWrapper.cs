/*
 * Exposes a collection of key/value pairs as a dynamic object, so that a dynamic member access by
 * name returns the value stored under the equal key.
 */
namespace GarbeNix.TaskFactory.FileGateway
{
    using System;
    using System.Collections.Generic;
    using System.Dynamic;
    using System.Linq;

    public class DynamicCollectionWrapper<TKey, TValue> : DynamicObject
    {
        readonly ICollection<KeyValuePair<TKey, TValue>> _instance;

        public DynamicCollectionWrapper(
            ICollection<KeyValuePair<TKey, TValue>> instance)
        {
            _instance = instance;
        }

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            result = null;
            try
            {
                // Takes the first pair whose key equals the member name, case-sensitively for
                // string keys. A missing key yields the default pair's null value, so absent and
                // null columns both return false and leave the result to the binder's fallback.
                result = _instance.FirstOrDefault(x => x.Key.Equals(binder.Name)).Value;
                return (result != null);
            }
            catch
            {

            }
            // Any exception during the lookup also counts as not found.
            result = null;
            return false;
        }
    }
}
