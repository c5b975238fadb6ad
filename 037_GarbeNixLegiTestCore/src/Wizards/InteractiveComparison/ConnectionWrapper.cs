using System;

using GalaSoft.MvvmLight;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    /// <summary>
    /// Holds properties about a connection created on the fly while the user is stepping through the wizard
    /// </summary>
    public class ConnectionWrapper : ViewModelBase, IConnection
    {
        /// <summary>
        /// The provider is fixed for the wrapper's life; the connection string and provider name
        /// are always read live from it, never copied.
        /// </summary>
        private readonly IGridDataProvider _dataProvider;
        private string _name;

        /// <summary>
        /// Initializes a new instance of the <see cref="ConnectionWrapper"/> class.
        /// </summary>
        /// <param name="dataProvider">The data provider.</param>
        /// <exception cref="ArgumentNullException">dataProvider</exception>
        public ConnectionWrapper(IGridDataProvider dataProvider)
        {
            // Fail here rather than later, since the id, name and both IConnection properties all
            // dereference the provider.
            if (dataProvider == null)
            {
                throw new ArgumentNullException("dataProvider");
            }

            _dataProvider = dataProvider;
            // The asset id and name are copied once; changing the provider's name afterwards does
            // not rename this wrapper, and the name can be overridden by the setter.
            ConnectionAssetId = dataProvider.UniqueId;
            Name = dataProvider.Name;
        }

        /// <summary>
        /// Gets the underlying data provider.
        /// </summary>
        /// <value>The data provider.</value>
        public IGridDataProvider DataProvider
        {
            get { return _dataProvider; }
        }

        /// <summary>
        /// Gets or sets the unique id.
        /// </summary>
        /// <value>The unique id.</value>
        public Guid ConnectionAssetId { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents this instance.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents this instance.</returns>
        public override string ToString()
        {
            // Null when the provider had no name, so a list showing wrappers gets an empty entry
            // rather than an exception here.
            return Name;
        }

        #region IConnection Members

        /// <summary>
        /// Gets the provider invariant name.
        /// </summary>
        /// <value>The provider invariant name.</value>
        public string ProviderInvariantName
        {
            get { return DataProvider.EffectiveProviderInvariantName; }
        }

        /// <summary>
        /// Gets the connection string.
        /// </summary>
        /// <value>The connection string.</value>
        public string ConnectionString
        {
            get { return DataProvider.EffectiveConnectionString; }
        }
        #endregion IConnection Members
    }
}
