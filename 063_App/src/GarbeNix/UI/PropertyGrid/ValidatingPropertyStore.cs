namespace GarbeNix.UI.PropertyGrid
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinControls.UI;
    using App.PropertyEditors;
    using Common.Helper;
    using Common.Options;

    public sealed class ValidatingPropertyStore : RadPropertyStore
    {
        #region Field
        private readonly List<ValidatedPropertyStoreItem> _validatedProperties;
        #endregion Field

        #region Constructor
        public ValidatingPropertyStore(IEnumerable<IOptionGroup> groups,
									   IntPtr owner)
                : this(GeneratePropertyStoreItems(groups, owner))
        {
            if (groups == null)
            {
                throw new ArgumentNullException("groups");
            }
        }

        internal ValidatingPropertyStore(IEnumerable<ValidatedPropertyStoreItem> propertyStoreItems)
        {
            if (propertyStoreItems == null)
            {
                throw new ArgumentNullException("propertyStoreItems");
            }

            _validatedProperties = new List<ValidatedPropertyStoreItem>(propertyStoreItems);
            AddRange(_validatedProperties);
        }
        #endregion Constructor

        #region Property
        /// <summary>
        /// Indicates whether the value of one the Validating property items
        /// is dirty
        /// </summary>
        public bool IsDirty
        {
            get { return _validatedProperties.Any(x => x.IsDirty); }
        }
        #endregion Property

        #region Method

        public void ApplyDirtyValuesToBackingStore()
        {
            _validatedProperties.Each(x => x.SaveDirtyValue.Raise());
        }

        public void ApplyValuesToBackingStore()
        {
            _validatedProperties.Each(x => x.SaveValue.Raise());
        }

        public void ResetToDefaultValues()
        {
            _validatedProperties.Each(x => x.ResetValueToDefault.Raise());
        }

        private static IEnumerable<ValidatedPropertyStoreItem> GeneratePropertyStoreItems(
			IEnumerable<IOptionGroup> groups,
			IntPtr owner)
        {
            if (groups == null)
            {
                yield break;
            }

            foreach (var group in groups)
            {
                var visitor = new OptionPropertyStoreBuilder(group.Title, owner);
                group.Each(x => x.Accept(visitor));

                foreach (var item in visitor)
                {
                    yield return item;
                }
            }
        }
        #endregion Method
    }
}
