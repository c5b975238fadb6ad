namespace GarbeNix.Common.Providers.Ssas2016
{
    using System.ComponentModel.Composition;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Providers.Ssas;
    using GarbeNix.Common.Sql.Interface;

    /// <summary>
    /// The source provider that Ssas2016CarbonProviderEntry hands its editor: SQL Server 2016, where Azure Analysis
    /// Services can be chosen (so the editor also offers location, user name, password and integrated sign-in).
    /// </summary>
    [Export(typeof(ISsasSourceProvider))]
    public class SsasSourceProvider : SsasSourceProviderBase
    {
        public override bool IsAzureAvailable
        {
            get { return true; }
        }

        public override SqlServerVersion ServerVersion
        {
            get { return SqlServerVersion.Sql2016; }
        }
    }
}
