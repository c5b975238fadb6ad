// Stand-in for Microsoft.Data.ConnectionUI.Dialog (Visual Studio data connection dialog): a data source (a kind of
// database) and the ADO.NET providers that reach it, named by provider invariant name.
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Microsoft.Data.ConnectionUI
{
    public class DataProvider
    {
        public DataProvider(string name, string displayName)
        {
            Name = name;
            DisplayName = displayName;
        }

        /// <summary>The ADO.NET provider invariant name, e.g. System.Data.SqlClient.</summary>
        public string Name { get; private set; }

        public string DisplayName { get; private set; }

        public override string ToString() => DisplayName;
    }

    public class DataSource
    {
        public DataSource(string name, string displayName)
        {
            Name = name;
            DisplayName = displayName;
            Providers = new List<DataProvider>();
        }

        public string Name { get; private set; }

        public string DisplayName { get; private set; }

        public ICollection<DataProvider> Providers { get; private set; }

        public override string ToString() => DisplayName;

        /// <summary>
        /// Offers each ADO.NET provider registered on this machine as a data source with that one provider.
        /// </summary>
        public static void AddStandardDataSources(DataConnectionDialog dialog)
        {
            if (dialog == null) throw new System.ArgumentNullException(nameof(dialog));
            foreach (DataRow row in DbProviderFactories.GetFactoryClasses().Rows)
            {
                var invariantName = (string)row["InvariantName"];
                var displayName = (string)row["Name"];
                var source = new DataSource(invariantName, displayName);
                source.Providers.Add(new DataProvider(invariantName, displayName));
                dialog.DataSources.Add(source);
            }
        }
    }
}
