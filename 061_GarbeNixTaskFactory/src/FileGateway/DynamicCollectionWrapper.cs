/*
 * Lets dynamic member reads look up a key/value collection, so reading member X returns the value
 * stored under key X.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;

namespace GarbeNix.TaskFactory.FileGateway
{
    public class DynamicCollectionWrapper<TKey, TValue> : DynamicObject
    {
        private readonly ICollection<KeyValuePair<TKey, TValue>> _collection;

        public DynamicCollectionWrapper(ICollection<KeyValuePair<TKey, TValue>> instance)
        {
            _collection = instance;
        }

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            result = null;
            try
            {
                // A missing key, a null value or any thrown exception all return false, so the
                // binder reports the member as not found.
                result = _collection.FirstOrDefault(x => x.Key.Equals(binder.Name)).Value;
                return result != null;
            }
            catch
            {
            }
            result = null;
            return false;
        }
    }
}
