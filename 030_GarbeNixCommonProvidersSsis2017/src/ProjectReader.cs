/*
 * Rebuilds an SSIS project-deployment project in memory from files on disk: the project file,
 * Project.params, each connection manager file and each package named in the manifest. Read
 * deserializes the project file and its manifest, decrypting the manifest when it is
 * password-encrypted. ReadProjectDeploymentProject then builds an offline Project, adding
 * properties, parameters, connections and packages in that order. Any XML carrying a Salt
 * attribute is passed through DecryptNode with the caller's project password before it is parsed.
 * A package that fails to load is reported to the message node and skipped, and the rest of the
 * read continues.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.DataTransformationServices.Project.ComponentModel;
using Microsoft.DataTransformationServices.Project.Serialization;
using Microsoft.DataWarehouse.VsIntegration.Shell.Project.Configuration;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssis2017.Serialization;
using GarbeNix.UI.Activities;
using Microsoft.SqlServer.Dts.Runtime;
using ConnectionManager = GarbeNix.Common.Providers.Ssis2017.Serialization.ConnectionManager;
using DataTransformationsProjectConfigurationOptions = Microsoft.DataTransformationServices.Project.DataTransformationsProjectConfigurationOptions;

namespace GarbeNix.Common.Providers.Ssis2017
{
    public static class ProjectReader
    {
        /// <summary>
        /// Pairs the deserialized project file with its manifest; Manifest is null when the project
        /// does not use the project deployment model.
        /// </summary>
        private class ProjectDetail
        {
            public ProjectDetail(ProjectSerialization project, ProjectManifest manifest)
            {
                Manifest = manifest;
                Project = project;
            }

            public ProjectSerialization Project
            {
                get; private set;
            }

            public ProjectManifest Manifest
            {
                get; private set;
            }
        }


        /// <summary>
        /// Fallback password given to the built project and its packages when the caller supplies
        /// none.
        /// </summary>
        private const string DefaultProjectPassword = "StaticPassword";

        /// <summary>
        /// Returns null for any deployment model other than Project, so callers must handle null;
        /// packagePasswords is required even if empty, while projectPassword may be null or empty.
        /// </summary>
        public static Project Read(string projectFileName, string projectPassword, IDictionary<string, string> packagePasswords, ActivityMessageNode messageNode)
        {
            if (packagePasswords == null)
                throw new ArgumentNullException("packagePasswords");

            var projectDirectory = Path.GetDirectoryName(projectFileName);

            var projectDetail = DeserializeProject(projectFileName, projectPassword);

            if (projectDetail.Project.DeploymentModel == DeploymentModel.Project)
            {
                return ReadProjectDeploymentProject(projectPassword, packagePasswords, projectDetail, projectDirectory, messageNode);
            }

            return null;
        }

        private static Project ReadProjectDeploymentProject(
            string projectPassword, IDictionary<string, string> packagePasswords, ProjectDetail projectDetail, string projectDirectory, ActivityMessageNode messageNode)
        {
            var project = Project.CreateProject();
            project.OfflineMode = true;

            SetProjectProperties(project, projectDetail.Manifest);
            var projectProtectionLevel = projectDetail.Manifest.ProtectionLevel;

            project.ProtectionLevel = projectProtectionLevel;
            // The in-memory project gets the caller's password or the default, but the decrypt
            // steps below receive the raw caller value.
            project.Password = string.IsNullOrEmpty(projectPassword) ? DefaultProjectPassword : projectPassword;

            //  Add parameters in
            AddParametersToProject(projectDirectory, project, projectPassword);

            //  Add connections in
            AddConnectionsToProject(projectDetail, projectDirectory, project, projectPassword);

            // Package passwords are keyed by the full path built from the project directory and
            // the manifest package name, so directory "dir" and package "Load.dtsx" look up
            // "dir\Load.dtsx". On a miss, a non-blank project password is used instead; otherwise
            // TryGetValue leaves the password null and the package loads without one.
            foreach (var package in projectDetail.Manifest.Packages)
            {
                var path = GetPackagePath(projectDirectory, package);
                string packagePassword;
                if (!packagePasswords.TryGetValue(path, out packagePassword) && !string.IsNullOrWhiteSpace(projectPassword))
                {
                    packagePassword = projectPassword;
                }

                try
                {
                    Package newPackage = LoadPackage(path, packagePassword);
                    // Once loaded, each package is re-keyed with the project's password and
                    // protection level. The manifest's entry-point flag is then copied onto the
                    // item just added under the package name.
                    newPackage.PackagePassword = string.IsNullOrEmpty(projectPassword) ? DefaultProjectPassword : projectPassword;
                    newPackage.ProtectionLevel = projectProtectionLevel;
                    project.PackageItems.Add(newPackage, package.Name);
                    project.PackageItems[package.Name].EntryPoint = package.EntryPoint;
                }
                catch (CrawlerException exc)
                {
                    // Only CrawlerException, which LoadPackage raises for packages the SSIS
                    // runtime rejects, is caught; that package is left out and the error goes to
                    // the message node if one was given, while any other exception ends the whole
                    // read.
                    if (messageNode != null)
                        messageNode.Add(exc);
                }
            }

            return project;
        }

        private static void AddConnectionsToProject(ProjectDetail projectDetail, string projectDirectory, Project project, string projectPassword)
        {
            var xmlSerializer = new XmlSerializer(typeof(ProjectConnectionManager));

            foreach (var connectionManager in projectDetail.Manifest.ConnectionManagers)
            {
                var connectionText = File.ReadAllText(GetConnectionManagerPath(projectDirectory, connectionManager));
                // A ":Salt=" attribute marks a file whose root element holds encrypted content;
                // the decrypted text replaces the original so both the deserializer and Load see
                // plain XML.
                if (connectionText.IndexOf(":Salt=", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    var xmlDocument = CreateXmlDocument(connectionText);

                    if (xmlDocument.DocumentElement != null)
                        connectionText = DecryptNode(xmlDocument.DocumentElement, projectPassword);
                }

                using (var stringReader = new StringReader(connectionText))
                {
                    // The text is parsed twice: first into ProjectConnectionManager only to learn
                    // CreationName, which picks the kind of connection to add, then the same text
                    // is loaded into the new item registered under the manifest name.
                    var deserialized = (ProjectConnectionManager)xmlSerializer.Deserialize(stringReader);
                    project.ConnectionManagerItems.Add(deserialized.CreationName, connectionManager.Name).Load(null,
                                                                                                               GenerateStreamFromString(connectionText));
                }
            }
        }

        /// <summary>
        /// The StreamWriter is flushed but not disposed, because disposing it would close the
        /// MemoryStream. Position is reset to 0 so the reader starts at the beginning. The returned
        /// stream belongs to the caller.
        /// </summary>
        private static Stream GenerateStreamFromString(string s)
        {
            MemoryStream stream = null;
            try
            {
                stream = new MemoryStream();
                var writer = new StreamWriter(stream);
                writer.Write(s);
                writer.Flush();
                stream.Position = 0;
                return stream;
            }
            catch (Exception)
            {
                if (stream != null)
                    stream.Dispose();
                throw;
            }
        }

        private static void AddParametersToProject(string projectDirectory, Project project, string projectPassword)
        {
            var parameters = LoadProjectParameters(GetProjectParameterPath(projectDirectory), projectPassword);
            foreach (var parameter in parameters.Parameters)
            {
                // DataType holds a TypeCode as an integer string, so "18" becomes TypeCode.String;
                // a non-numeric value makes int.Parse throw and stops the read.
                project.Parameters.Add(parameter.Name, (TypeCode)int.Parse(parameter.Properties["DataType"], CultureInfo.InvariantCulture)).LoadFromXML(parameter.GetXml(), new DefaultEvents());
            }
        }

        private static string GetConnectionManagerPath(string projectDirectory, ConnectionManager connectionManager)
        {
            return Path.Combine(projectDirectory, connectionManager.Name);
        }

        private static string GetProjectParameterPath(string projectDirectory)
        {
            // Parameters come from the fixed file name Project.params in the project directory;
            // File.ReadAllText throws if it is absent.
            return Path.Combine(projectDirectory, "Project.params");
        }

        private static ProjectParameters LoadProjectParameters(string file, string password)
        {
            var xmlSerializer = new XmlSerializer(typeof(ProjectParameters));
            var xmlText = File.ReadAllText(file);
            if (xmlText.IndexOf(":Salt=", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                var xmlDocument = CreateXmlDocument(xmlText);

                if (xmlDocument.DocumentElement != null)
                    xmlText = DecryptNode(xmlDocument.DocumentElement, password);
            }

            using (var stringReader = new StringReader(xmlText))
            {
                return (ProjectParameters)xmlSerializer.Deserialize(stringReader);
            }
        }

        private static XmlDocument CreateXmlDocument(string text)
        {
            var xmlDocument = new XmlDocument();
            // With no resolver, DTDs or entities the text refers to are not fetched while parsing.
            xmlDocument.XmlResolver = null;
            xmlDocument.LoadXml(text);
            return xmlDocument;
        }

        private static void SetProjectProperties(Project project, ProjectManifest manifest)
        {
            // Only the five listed keys are copied and any others are ignored; version parts are
            // parsed with the invariant culture and throw FormatException when they are not whole
            // numbers.
            foreach (var key in manifest.Properties.Keys)
            {
                switch (key)
                {
                    case "Name":
                        project.Name = manifest.Properties[key];
                        break;
                    case "VersionMajor":
                        project.VersionMajor = int.Parse(manifest.Properties[key], CultureInfo.InvariantCulture);
                        break;
                    case "VersionMinor":
                        project.VersionMinor = int.Parse(manifest.Properties[key], CultureInfo.InvariantCulture);
                        break;
                    case "VersionBuild":
                        project.VersionBuild = int.Parse(manifest.Properties[key], CultureInfo.InvariantCulture);
                        break;
                    case "VersionComments":
                        project.VersionComments = manifest.Properties[key];
                        break;
                }
            }
        }

        private static string GetPackagePath(string projectDirectory, PackageManifest package)
        {
            return Path.Combine(projectDirectory, package.Name);
        }

        private static Package LoadPackage(string path, string packagePassword)
        {
            var packageXml = File.ReadAllText(path);
            // The package is loaded offline, without signature checking and ignoring
            // configurations, so only the package XML itself shapes the load.
            var package = new Package();
            package.OfflineMode = true;
            package.CheckSignatureOnLoad = false;
            package.IgnoreConfigurationsOnLoad = true;

            //  This is a bit of an odd hack, but the password should be set BEFORE the package is loaded from XML in order
            //  for the correct load to be done
            if (!string.IsNullOrEmpty(packagePassword))
                package.PackagePassword = packagePassword;

            // The first load has no event listener. If it fails, the XML is loaded again with a
            // PackageLoader.DtsEvents listener only to collect the runtime's messages. A
            // CrawlerException carrying those messages and the first exception is then thrown,
            // whether or not the second load succeeds.
            try
            {
                package.LoadFromXML(packageXml, null);
            }
            catch (DtsException exc)
            {
                var packageLoader = new PackageLoader.DtsEvents();

                try
                {
                    //  Try to load the package in - we'll throw the original exception
                    package.LoadFromXML(packageXml, packageLoader);
                }
                catch (DtsException)
                {
                }

                throw new CrawlerException(packageLoader.Messages, exc);
            }

            return package;
        }

        private static ProjectDetail DeserializeProject(string project, string password)
        {
            var xmlAttributeOverrides = new XmlAttributeOverrides();
            // XmlSerializer takes overrides only at construction, so the overrides for
            // DataTransformationsProjectConfigurationOptions at the concrete level are prepared
            // before the serializer is built.
            ProjectConfigurationOptions.PrepareSerializationOverrides(typeof(DataTransformationsProjectConfigurationOptions),
                                                                      SerializationLevel.Concrete, xmlAttributeOverrides);
            var xmlSerializer = new XmlSerializer(typeof(ProjectSerialization), xmlAttributeOverrides);

            using (var file = File.OpenRead(project))
            {
                var deserialized = (ProjectSerialization)xmlSerializer.Deserialize(file);

                if (deserialized.DeploymentModel == DeploymentModel.Project)
                {
                    // For project deployment, the manifest is the inner XML of the
                    // deployment-specific node. When that XML mentions EncryptAllWithPassword, its
                    // first child holds the encrypted manifest and is replaced by its decrypted
                    // text.
                    var xml = deserialized.DeploymentModelSpecificXmlNode.InnerXml;

                    if (xml.IndexOf("EncryptAllWithPassword", StringComparison.OrdinalIgnoreCase) >= 0 && deserialized.DeploymentModelSpecificXmlNode.FirstChild != null)
                    {
                        xml = DecryptNode(deserialized.DeploymentModelSpecificXmlNode.FirstChild, password);
                    }

                    xmlSerializer = new XmlSerializer(typeof(ProjectManifest));
                    using (var stringReader = new StringReader(xml))
                    {
                        var manifest = (ProjectManifest)xmlSerializer.Deserialize(stringReader);
                        return new ProjectDetail(deserialized, manifest);
                    }
                }

                // Package-deployment projects come back with no manifest.
                return new ProjectDetail(deserialized, null);
            }
        }

        /// <summary>
        /// Decrypts a node whose Salt and IV attributes are base64 and whose inner text is base64
        /// ciphertext, returning the UTF-8 plaintext. Missing attributes or bad base64 raise
        /// InvalidDataException. A decryption failure, which a wrong password usually causes,
        /// becomes PackageEncryptedException.
        /// </summary>
        [Localizable(false)]
        internal static string DecryptNode(XmlNode xmlNode, string password)
        {
            var salt = GetNamedItem(xmlNode, "Salt");
            var rgbIV = GetNamedItem(xmlNode, "IV");
            if (salt == null || rgbIV == null)
                throw new InvalidDataException("Invalid manifest data");

            byte[] saltBytes, rgbIVBytes;
            try
            {
                saltBytes = System.Convert.FromBase64String(salt.Value);
                rgbIVBytes = System.Convert.FromBase64String(rgbIV.Value);
            }
            catch (FormatException exc)
            {
                throw new InvalidDataException("Invalid manifest data", exc);
            }

            using (TripleDESCryptoServiceProvider tripleDesCryptoProvider = new TripleDESCryptoServiceProvider())
            {
                tripleDesCryptoProvider.IV = rgbIVBytes;

                using (PasswordDeriveBytes passwordDerive = new PasswordDeriveBytes(password, saltBytes))
                {
                    const int transformLength = 192;

                    // A 192-bit (24-byte) Triple DES key is derived from the password and salt
                    // with SHA1 through CryptDeriveKey, which also takes the IV.
                    tripleDesCryptoProvider.Key = passwordDerive.CryptDeriveKey("TripleDES", "SHA1", transformLength, tripleDesCryptoProvider.IV);

                    byte[] collectionBytes;
                    try
                    {
                        collectionBytes = System.Convert.FromBase64String(xmlNode.InnerText);
                    }
                    catch (FormatException exc)
                    {
                        throw new InvalidDataException("Invalid manifest data", exc);
                    }

                    try
                    {
                        using (var cipherStream = new MemoryStream(collectionBytes))
                        using (var cs = new CryptoStream(cipherStream, tripleDesCryptoProvider.CreateDecryptor(), CryptoStreamMode.Read))
                        using (StreamReader sr = new StreamReader(cs, Encoding.UTF8))
                        {
                            // The ciphertext is pulled through the decryptor and read to the end
                            // as UTF-8; padding errors from a wrong key surface during this read.
                            return sr.ReadToEnd();
                        }
                    }
                    catch (CryptographicException)
                    {
                        throw new PackageEncryptedException();
                    }
                    catch (ArgumentException)
                    {
                        throw new PackageEncryptedException();
                    }
                }
            }
        }

        /// <summary>
        /// Matches by local name, case-insensitively, so a prefixed attribute such as SSIS:Salt is
        /// found by "Salt". The first match wins, and null comes back when the node has no
        /// attributes or none matches.
        /// </summary>
        internal static XmlAttribute GetNamedItem(XmlNode rootNode, string name)
        {
            var attributes = rootNode.Attributes;
            if (attributes == null)
                return null;

            return attributes.OfType<XmlAttribute>().FirstOrDefault(x => string.Equals(x.LocalName, name, StringComparison.OrdinalIgnoreCase));
        }
    }
}
