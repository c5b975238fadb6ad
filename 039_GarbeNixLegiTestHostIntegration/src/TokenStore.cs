/*
 * Keeps an access and refresh token pair per server name in one encrypted XML file under the core
 * storage path. Every public call reloads the whole file, and each change rewrites it in full from
 * the loaded dictionary, so nothing is cached between calls. Server names are compared without
 * regard to letter case.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.HostIntegration
{
    public static class TokenStore
    {
        /// <summary>
        /// Built by plain concatenation, so the file lands inside the storage directory only when
        /// CoreStorageProvider.Path ends with a separator.
        /// </summary>
        private static readonly string TokenStoreFile = CoreStorageProvider.Path + "TokenStore.dat";

        public static bool ContainsTokenFor(string server)
        {
            // Null, empty and whitespace-only names all throw ArgumentNullException, the same rule
            // every public method here applies.
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentNullException(nameof(server));

            return Load().ContainsKey(server);
        }

        public static TokenStoreEntry GetTokenFor(string server, Guid testSuiteId)
        {
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentNullException(nameof(server));

            TokenStoreEntry tokens;
            // Returns null when the server has no entry, including when the file does not exist
            // yet.
            if (!Load().TryGetValue(server, out tokens))
            {
                return null;
            }

            return tokens;
        }

        public static void SetTokensFor(string server, ITokenPair pair, Guid testSuiteId)
        {
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentNullException(nameof(server));
            if (pair == null) throw new ArgumentNullException(nameof(pair));

            SetTokensFor(server, pair.AccessToken, pair.RefreshToken, testSuiteId);
        }

        public static void SetTokensFor(string server, string accessToken, string refreshToken, Guid testSuiteId)
        {
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentNullException(nameof(server));
            if (string.IsNullOrWhiteSpace(accessToken)) throw new ArgumentNullException(nameof(accessToken));
            if (string.IsNullOrWhiteSpace(refreshToken)) throw new ArgumentNullException(nameof(refreshToken));
            
            var tokenStore = Load();
            // The loaded dictionary ignores case, so this assignment replaces an existing entry
            // for the same server written in any letter case.
            tokenStore[server] = new TokenStoreEntry(accessToken, refreshToken);

            Save(tokenStore);
        }

        public static void ClearTokensFor(string server, Guid testSuiteId)
        {
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentNullException(nameof(server));

            var tokenStore = Load();
            // Removing a server that has no entry is not an error; the file is still rewritten.
            tokenStore.Remove(server);

            Save(tokenStore);
        }

        private static void Save(IDictionary<string, TokenStoreEntry> dictionary)
        {
            var root = new XElement("root");
            foreach (var pair in dictionary)
            {
                // Each entry becomes an element with attributes s, a and r holding the server,
                // access token and refresh token, the names Load reads back.
                root.Add(new XElement("entry", pair.Key.ToXAttribute("s"), pair.Value.AccessToken.ToXAttribute("a"), pair.Value.RefreshToken.ToXAttribute("r")));
            }

            // The whole XML text is encrypted as one string, and the directory is ensured before
            // writing so a first save can succeed.
            var serializedContents = StringEncrypt.Encrypt(root.ToString());
            FileHelper.EnsureDirectoryExistsForFile(TokenStoreFile);
            File.WriteAllText(TokenStoreFile, serializedContents);
        }

        private static IDictionary<string, TokenStoreEntry> Load()
        {
            var dictionary = new Dictionary<string, TokenStoreEntry>(StringComparer.OrdinalIgnoreCase);
            // A missing file means there are no tokens, not an error.
            if (!File.Exists(TokenStoreFile))
            {
                return dictionary;
            }

            var decryptedContents = StringEncrypt.Decrypt(File.ReadAllText(TokenStoreFile));
            var root = XElement.Parse(decryptedContents);

            var tokenStoreElements = root.Elements();
            foreach (var element in tokenStoreElements)
            {
                var server = element.GetChildAttributeValue("s");
                var accessToken = element.GetChildAttributeValue("a");
                var refreshToken = element.GetChildAttributeValue("r");

                // Incomplete elements are skipped, which also keeps the TokenStoreEntry
                // constructor from throwing on blank values; a later element for the same server
                // overwrites an earlier one.
                if (string.IsNullOrWhiteSpace(server)
                    || string.IsNullOrWhiteSpace(accessToken) || string.IsNullOrWhiteSpace(refreshToken))
                    continue;

                dictionary[server] = new TokenStoreEntry(accessToken, refreshToken);
            }

            return dictionary;
        }
    }
}
