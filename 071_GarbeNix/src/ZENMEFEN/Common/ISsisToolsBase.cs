using System.Collections.Generic;

namespace ZENMEFEN.Common
{
    /// <summary>
    /// Package operations of one SSIS version: loading a package from SQL Server or the SSIS
    /// store, its protection level and XML, and the listing of a store folder.
    /// </summary>
    public interface ISsisToolsBase
    {
        object LoadSsisPackage(int location, string packagePath, string serverName, string userName, string password,
                               bool isWindowsAuthentication, ref string packagePassword, ref bool hasVersions);

        int GetProtectionLevel(object package);

        void SetPackageProtectionLevel(int protectionLevel, object package);

        string GetSsisPackageXml(object package);

        IEnumerable<SsisStoreItem> PopulateImmediateChildrenInSsisStore(string serverName, string path, int location,
                                                                        bool isWindowsAuthentication, string userName, string password);
    }
}
