/*
 * Reads OAuth 2 provider settings from XML files with the .oauth extension in one directory and
 * turns each file into an OAuthConfiguration. LoadConfigurationFiles checks that the directory
 * exists, enumerates the files and hands each path to LoadFile. LoadFile parses the XML and maps
 * the child elements of the first Settings element onto the configuration's properties. Absent
 * elements fall back to defaults instead of failing, so a file only needs the settings its
 * provider uses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2
{
    using System.IO;
    using System.Xml.Linq;

    public class OAuthConfigurationLoader
    {
        /// <summary>
        /// Only files directly in the directory are matched, because GetFiles is called without a
        /// search option. The list is built eagerly, so one unreadable or malformed file makes the
        /// whole call throw and no partial list comes back.
        /// </summary>
        public static IList<OAuthConfiguration> LoadConfigurationFiles(string directory)
        {
            if (Directory.Exists(directory) == false)
            {
                throw new DirectoryNotFoundException(directory);
            }

            return (from file in Directory.GetFiles(directory, "*.oauth") select LoadFile(file)).ToList();
        }

        private static OAuthConfiguration LoadFile(string pathToFile)
        {
            var doc = XDocument.Load(pathToFile);

            // Only the first Settings element found anywhere in the document is used, and a file
            // without one throws at the [0] index. Missing string elements become empty, and
            // RefreshTokenRequestMethod defaults to Post. IsBearerToken is false when absent, but
            // any text other than true or false makes Convert.ToBoolean throw FormatException.
            // Name is the bare file name, so C:\cfg\api.oauth gives api.oauth.
            return (from setting in doc.Descendants("Settings") select new OAuthConfiguration { Name = Path.GetFileName(pathToFile), AuthorizationRequestUrl = setting.Element("AuthorizationRequestUrl") == null ? string.Empty : setting.Element("AuthorizationRequestUrl").Value, AuthorizationRequestMethod = setting.Element("AuthorizationRequestMethod") == null ? string.Empty : setting.Element("AuthorizationRequestMethod").Value, AuthorizationReturnUrl = setting.Element("AuthorizationReturnUrl") == null ? string.Empty : setting.Element("AuthorizationReturnUrl").Value, GrantCodeQueryStringParameter = setting.Element("GrantCodeQueryStringParameter") == null ? string.Empty : setting.Element("GrantCodeQueryStringParameter").Value, AccessTokenRequestUrl = setting.Element("AccessTokenRequestUrl") == null ? string.Empty : setting.Element("AccessTokenRequestUrl").Value, AccessTokenValidationRequestUrl = setting.Element("AccessTokenValidationRequestUrl") == null ? string.Empty : setting.Element("AccessTokenValidationRequestUrl").Value, AccessTokenRequestUrlQueryParameters = setting.Element("AccessTokenRequestUrlQueryParameters") == null ? string.Empty : setting.Element("AccessTokenRequestUrlQueryParameters").Value, AccessTokenRequestMethod = setting.Element("AccessTokenRequestMethod") == null ? string.Empty : setting.Element("AccessTokenRequestMethod").Value, AccessTokenJsonToken = setting.Element("AccessTokenJsonToken") == null ? string.Empty : setting.Element("AccessTokenJsonToken").Value, AccessTokenExpiresInJsonToken = setting.Element("AccessTokenExpiresInJsonToken") == null ? string.Empty : setting.Element("AccessTokenExpiresInJsonToken").Value, AccessTokenExpiresInMode = setting.Element("AccessTokenExpiresInMode") == null ? string.Empty : setting.Element("AccessTokenExpiresInMode").Value, IsBearerToken = setting.Element("IsBearerToken") != null && Convert.ToBoolean(setting.Element("IsBearerToken").Value), RefreshTokenRequestUrl = setting.Element("RefreshTokenRequestUrl") == null ? string.Empty : setting.Element("RefreshTokenRequestUrl").Value, RefreshTokenRequestUrlQueryParameters = setting.Element("RefreshTokenRequestUrlQueryParameters") == null ? string.Empty : setting.Element("RefreshTokenRequestUrlQueryParameters").Value, RefreshTokenJsonPath = setting.Element("RefreshTokenJsonPath") == null ? string.Empty : setting.Element("RefreshTokenJsonPath").Value, RefreshTokenRequestMethod = setting.Element("RefreshTokenRequestMethod") == null ? "Post" : setting.Element("RefreshTokenRequestMethod").Value }).ToArray()[0];
        }
    }
}
