namespace GarbeNix.Common.Providers.Ssas2012
{
    using System.ComponentModel.Composition;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Providers.Ssas;
    using GarbeNix.Common.Sql.Interface;

    /// <summary>
    /// Exported through MEF so hosts find this provider by the ISsasSourceProvider contract.
    /// </summary>
    [Export(typeof (ISsasSourceProvider))]
    public class SsasSourceProvider : SsasSourceProviderBase
    {
        #region Instance Properties
        /// <summary>
        /// Gets a value indicating whether this instance has azure available.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance has azure available; otherwise, <c>false</c>.
        /// </value>
        public override bool IsAzureAvailable
        {
            get
            {
                // Azure connections are not offered for this source.
                return false;
            }
        }

        /// <summary>
        /// Gets the server version.
        /// </summary>
        /// <value>
        /// The server version.
        /// </value>
        public override SqlServerVersion ServerVersion
        {
            get
            {
                // Identifies this provider as the SQL Server 2012 variant.
                return SqlServerVersion.Sql2012;
            }
        }
        #endregion
    }
}
