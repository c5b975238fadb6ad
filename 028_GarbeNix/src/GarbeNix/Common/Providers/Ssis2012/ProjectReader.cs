using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.DataTransformationServices.Project;
using Microsoft.DataTransformationServices.Project.ComponentModel;
using Microsoft.DataTransformationServices.Project.Serialization;
using Microsoft.DataWarehouse.VsIntegration.Shell.Project.Configuration;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Providers.Ssis2017.Serialization;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.UI.Activities;
using ConnectionManager = GarbeNix.Common.Providers.Ssis2017.Serialization.ConnectionManager;
using Parameter = GarbeNix.Common.Providers.Ssis2017.Serialization.Parameter;

namespace GarbeNix.Common.Providers.Ssis2012
{
    /// <summary>
    /// Reads project-model files from disk into an in-memory project, decrypting password-protected
    /// sections where needed.
    /// </summary>
    public static class ProjectReader
    {

        #region Private Fields

        /// <summary>
        /// This is used as the project and package password whenever the caller supplies an empty
        /// or null project password.
        /// </summary>
        private const string DefaultSsisProjectPassword = "StaticPassword";

        #endregion

        // *******************************************************************
        // These methods handle the reading of Ssis 2012 project files
        // *******************************************************************

        // *******************************************************************
        #region Project

        /// <summary>
        /// This method reads in the project and all the packages in the project.
        /// </summary>
        /// <param name="projectFileName">The full path and filename for the project.</param>
        /// <param name="projectPassword">The password for the project.</param>
        /// <param name="packagePasswords">The package passwords.</param>
        /// <param name="messageNode">The message node.</param>
        /// <returns>An SSIS project object.</returns>
        /// <exception cref="PackageEncryptedException">
        /// Thrown when the password provided does not match.
        /// </exception>
        /// <exception cref="CrawlerException">
        /// Thrown when the package cannot be read.
        /// </exception>
        public static Project Read(string projectFileName, string projectPassword, IDictionary <string,string> packagePasswords, ActivityMessageNode messageNode)
        {
            // Argument check
            if (packagePasswords == null)
            {
                throw new ArgumentNullException("packagePasswords");
            }

            // Connection, parameter and package file names are all resolved relative to this
            // directory.
            var directory = Path.GetDirectoryName(projectFileName);
            var contents = LoadProjectAndDetail(projectFileName, projectPassword);
            // In the package deployment model the bundle has no manifest, so only project-model
            // files go on to be read.
            if (contents.Project.DeploymentModel == DeploymentModel.Project)
            {
                return ReadProjectPackage(projectPassword, packagePasswords, contents, directory, messageNode);
            }
            // A null result means the file was not in the project deployment model. Callers must
            // handle null.
            return null;
        }

        /// <summary>
        /// Reads a project that is based on the new serialized package format.
        /// </summary>
        /// <param name="projectPassword">
        /// The global password to use for the project.  This is used only when a package password
        /// is not defined in the packagePasswords dictionary.
        /// </param>
        /// <param name="packagePasswords">
        /// The packagePasswords dictionary of passwords for specific package names.
        /// </param>
        /// <param name="contents">
        /// The project detail to read. This contains the project serialization and the project
        /// manifest.
        /// </param>
        /// <param name="projectDirectory">
        /// The directory of the project.
        /// </param>
        /// <param name="messageNode">
        /// The activity message node to use to report messages.
        /// </param>
        /// <returns>
        /// An SSIS 2012 project object.
        /// </returns>
        /// <exception cref="PackageEncryptedException">
        /// Thrown when the password provided does not match.
        /// </exception>
        /// <exception cref="CrawlerException">
        /// Thrown when the package cannot be read.
        /// </exception>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The caller needs to dispose - otherwise there are errors accessing the project objects.")]
        private static Project ReadProjectPackage(
            string projectPassword,
            IDictionary<string, string> packagePasswords,
            ProjectBundle contents,
            string projectDirectory,
            ActivityMessageNode messageNode)
        {
            Project project = Project.CreateProject();
            // Offline mode keeps the object model from contacting data sources while the project
            // is being built.
            project.OfflineMode = true;
            SetProjectProperties(project, contents.Manifest);
            // Every package is given the manifest's protection level, so the project and its
            // packages stay consistent.
            var protectionLevel = contents.Manifest.ProtectionLevel; 
            project.ProtectionLevel = protectionLevel;
            project.Password = !string.IsNullOrEmpty(projectPassword)
                                   ? projectPassword
                                   : DefaultSsisProjectPassword;
            // Parameters are added before connections and packages, so they already exist when
            // packages that may reference them are loaded.
            AddParametersToProject(projectDirectory, project, projectPassword);
            AddConnectionsToProject(contents, projectDirectory, project,projectPassword);
            foreach (PackageManifest package in contents.Manifest.Packages)
            {
                string packageFile = GetPackagePath(projectDirectory, package);
                string packagePassword;
                // Passwords are looked up by the full combined path, not by the package name.
                // Dictionary keys must therefore be built the same way as GetPackagePath builds
                // them.
                if (!packagePasswords.TryGetValue(packageFile,out packagePassword))
                {
                    // A whitespace-only project password is not used as a fallback for packages,
                    // yet line 119 still sets it as the project password. If there is no
                    // dictionary entry and no usable project password, the package password stays
                    // null and LoadPackage sets none.
                    if (!string.IsNullOrWhiteSpace(projectPassword))
                    {
                        packagePassword = projectPassword;
                    }
                }
                try
                {
                    Package dtsPackage = LoadPackage(packageFile,packagePassword);
                    // This is set after the load, so it governs how the package is saved within
                    // the project, not how it was opened. It matches the project password, or the
                    // default when none was given.
                    dtsPackage.PackagePassword = string.IsNullOrEmpty(projectPassword)
                    ? DefaultSsisProjectPassword : projectPassword;
                    dtsPackage.ProtectionLevel = protectionLevel;
                    // add to project
                    project.PackageItems.Add(dtsPackage, package.Name);
                    // The item is fetched back by name to set EntryPoint. Package names must be
                    // unique within the manifest, or the add fails.
                    project.PackageItems[package.Name].EntryPoint = package.EntryPoint;
                }
                catch (CrawlerException cre)
                {
                    // With no message node, a failed package is skipped silently and is simply
                    // absent from the project.
                    if (messageNode != null)
                    {
                        messageNode.Add(cre);
                    }
                 }
            }
            return project;
        }

        /// <summary>
        /// Adds all connection managers to the project.
        /// </summary>
        /// <param name="projectDetail">
        /// The detail to add.  This includes project.params and the project's serialized output.
        /// </param>
        /// <param name="projectDirectory">
        /// The directory of the project.
        /// </param>
        /// <param name="project">
        /// The SSIS 2012 project object.
        /// </param>
        /// <param name="projectPassword">
        /// The project password used to open encrypted sections.
        /// </param>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The caller needs to dispose - otherwise there are errors accessing the project objects.")]
        private static void AddConnectionsToProject(ProjectBundle projectDetail, string projectDirectory, Project project, string projectPassword)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ProjectConnectionManager));

            foreach (ConnectionManager connection in projectDetail.Manifest.ConnectionManagers)
            {
                string connectionFilePath = GetConnectionFilePath(projectDirectory, connection);
                string connectionXml = File.ReadAllText(connectionFilePath);
                // An encrypted connection file carries a prefixed Salt attribute such as
                // "DTS:Salt=". Without that marker the text is treated as plain XML and passed on
                // unchanged.
                if (connectionXml.IndexOf(":Salt=", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    XmlDocument serializedConnection = Serialize(connectionXml);
                    if (serializedConnection.DocumentElement != null)
                    {
                        connectionXml = DecryptManifestXml(serializedConnection.DocumentElement, projectPassword);
                    }
                }
                using (StringReader reader = new StringReader(connectionXml))
                {
                    ProjectConnectionManager connectionModel = (ProjectConnectionManager)serializer.Deserialize(reader);
                    // The deserialized model is used only to get CreationName for creating the
                    // connection manager. The connection's own Load then reads the same XML again
                    // from a fresh stream.
                    project.ConnectionManagerItems.Add(connectionModel.CreationName, connection.Name)
                        .Load(null, ToStream(connectionXml));
                }
            }
        }

        private static Stream ToStream(string unparsedXml)
        {
            MemoryStream stream = null;
            try
            {
                stream = new MemoryStream();
                StreamWriter writer = new StreamWriter(stream);
                writer.Write(unparsedXml);
                writer.Flush();
                // The position is rewound so that readers start at the first written byte instead
                // of the end.
                stream.Position = 0;
                return stream;
            }
            catch (Exception)
            {
                // The stream is disposed only on failure. On success, the caller owns the returned
                // stream.
                if (stream != null)
                {
                    stream.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Adds parameters to the project.
        /// </summary>
        /// <param name="projectDirectory">
        /// The directory containing the project and its project parameters file.
        /// </param>
        /// <param name="project">
        /// The project object to which to add the parameters.
        /// </param>
        /// <param name="projectPassword">
        /// The project password to open password based encrypted sections.
        /// </param>
        /// <exception cref="CrawlerException">
        /// The project parameter file could not be read.
        /// </exception>
        private static void AddParametersToProject(string projectDirectory, Project project, string projectPassword)
        {
            // A missing Project.params file throws from File.ReadAllText and ends the read.
            foreach (Parameter packageParameter in ReadParameterFile(GetProjectParametersPath(projectDirectory), projectPassword).Parameters)
            {
                project.Parameters.Add(
                    packageParameter.Name,
                    (TypeCode)int.Parse(packageParameter.Properties["DataType"], CultureInfo.InvariantCulture))
                    .LoadFromXML(packageParameter.GetXml(), new DefaultEvents());
            }
        }

        /// <summary>
        /// Determines the path to the connection manager file for a connection manager.
        /// </summary>
        /// <param name="projectDirectory">
        /// The directory path of the project.
        /// </param>
        /// <param name="connection">
        /// The connection.
        /// </param>
        /// <returns>
        /// The full file path to the connection manager file.
        /// </returns>
        private static string GetConnectionFilePath(string projectDirectory, ConnectionManager connection)
        {
            // The manifest name is a file name relative to the project directory.
            return Path.Combine(projectDirectory, connection.Name);
        }

        /// <summary>
        /// Gets the path to the project parameters file.
        /// </summary>
        /// <param name="projectDirectory">
        /// The directory containing the project.
        /// </param>
        /// <returns>
        /// The path to the project.params file.
        /// </returns>
        private static string GetProjectParametersPath(string projectDirectory)
        {
            return Path.Combine(projectDirectory, "Project.params");
        }

        /// <summary>
        /// Reads the package parameter file and optionally applies encryption.
        /// </summary>
        /// <param name="packageParametersPath">
        /// The package parameter path.
        /// </param>
        /// <param name="projectPassword">
        /// The project password used to decrypt sections with EncryptSensitiveParameterSeparately.
        /// </param>
        /// <returns>
        /// The project parameters.
        /// </returns>
        private static ProjectParameters ReadParameterFile(string packageParametersPath, string projectPassword)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ProjectParameters));
            string paramsXml = File.ReadAllText(packageParametersPath);
            // The same ":Salt=" marker check used for connection files applies here. Plain
            // parameter files skip decryption and go straight to deserialization.
            if (paramsXml.IndexOf(":Salt=", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                XmlDocument serializedXml = Serialize(paramsXml);
                if (serializedXml.DocumentElement != null)
                {
                    paramsXml = DecryptManifestXml(serializedXml.DocumentElement, projectPassword);
                }
            }
            using (StringReader reader = new StringReader(paramsXml))
            {
                return (ProjectParameters)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Compiles an xml document from a raw string.
        /// </summary>
        /// <param name="xml">
        /// The xml.
        /// </param>
        /// <returns>
        /// An XML document.
        /// </returns>
        private static XmlDocument Serialize(string xml)
        {
            XmlDocument serializedXml = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched
            // while it is parsed.
            serializedXml.XmlResolver = null;
            serializedXml.LoadXml(xml);
            return serializedXml;
        }

        /// <summary>
        /// Sets the properties of the project from the manifest.
        /// </summary>
        /// <param name="project">
        /// The project existing in SSIS 2012 object model.
        /// </param>
        /// <param name="manifest">
        /// The manifest from the project file.
        /// </param>
        private static void SetProjectProperties(Project project, ProjectManifest manifest)
        {
            // Keys not listed here are ignored. The version values must be integers, or int.Parse
            // throws FormatException.
            foreach (string propertyName in manifest.Properties.Keys)
            {
                switch (propertyName)
                {
                    case "Name":
                        project.Name = manifest.Properties[propertyName];
                        break;
                    case "VersionMajor":
                        project.VersionMajor = int.Parse(manifest.Properties[propertyName], CultureInfo.InvariantCulture);
                        break;
                    case "VersionMinor":
                        project.VersionMinor = int.Parse(manifest.Properties[propertyName], CultureInfo.InvariantCulture);
                        break;
                    case "VersionBuild":
                        project.VersionBuild = int.Parse(manifest.Properties[propertyName], CultureInfo.InvariantCulture);
                        break;
                    case "VersionComments":
                        project.VersionComments = manifest.Properties[propertyName];
                        break;
                }
            }
        }

        /// <summary>
        /// Gets the complete path of a package.
        /// </summary>
        /// <param name="projectDirectory">
        /// The project directory.
        /// </param>
        /// <param name="package">
        /// The package manifest.
        /// </param>
        /// <returns>
        /// The complete path to the package.
        /// </returns>
        private static string GetPackagePath(string projectDirectory, PackageManifest package)
        {
            // The package name is a file name relative to the project directory, and it is also
            // the key used for password lookup.
            return Path.Combine(projectDirectory, package.Name);
        }

        /// <summary>
        /// Loads the package from a given file.
        /// </summary>
        /// <param name="packagePath">
        /// The path to the package file.  This file must exist.
        /// </param>
        /// <param name="packagePassword">
        /// The package password to use to open the package. This is used
        /// if a password is required.
        /// </param>
        /// <returns>
        /// A package object.
        /// </returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "The caller needs to dispose - otherwise there are errors accessing the project objects.")]
        private static Package LoadPackage(string packagePath, string packagePassword)
        {
            string packageXml = File.ReadAllText(packagePath);
            // Signature checks and configurations are skipped on load, so the package is read
            // exactly as saved in the file.
            var package = new Package() {OfflineMode = true, CheckSignatureOnLoad = false, IgnoreConfigurationsOnLoad = true};
            // The password is set only when one exists, leaving the package default for
            // unprotected files.
            if (!string.IsNullOrEmpty(packagePassword))
            {
                package.PackagePassword = packagePassword;
            }
            try
            {
                package.LoadFromXML(packageXml, null);
            }
            catch (DtsException dtsException)
            {
                // The first load ran with no events, so nothing was captured. A second load with a
                // collecting events object gathers the messages, and the original exception is
                // kept as the inner exception of the CrawlerException.
                Ssis2017.PackageLoader.DtsEvents events = new Ssis2017.PackageLoader.DtsEvents();
                try
                {
                    package.LoadFromXML(packageXml, events);
                }
                catch (DtsException)
                {
                    // ignore, because we already have all we need.
                }
                throw new CrawlerException(events.Messages, dtsException);
            }
            return package;
        }

        /// <summary>
        /// Loads the project manifest and detail from a project manifest file given its file name.
        /// </summary>
        /// <param name="projectFileName">
        /// The project file name.
        /// </param>
        /// <param name="projectPassword">
        /// The project password used to decrypt sections with EncryptSensitiveParameterSeparately.
        /// If the project was not built with this option (e.g.  when it was opened from the source control
        /// system) then this password is not needed.
        /// </param>
        /// <returns>
        /// A project detail object.
        /// </returns>
        /// <exception cref="PackageEncryptedException">
        /// Thrown when the password provided does not match.
        /// </exception>
        /// <exception cref="CrawlerException">
        /// Thrown when the package cannot be read.
        /// </exception>
        private static ProjectBundle LoadProjectAndDetail(string projectFileName, string projectPassword)
        {
            // create deserializer for converting to .NET
            XmlAttributeOverrides overrides = new XmlAttributeOverrides();
            // These overrides let the serializer recognise the configuration options type inside
            // the project file.
            ProjectConfigurationOptions.PrepareSerializationOverrides(
                typeof(DataTransformationsProjectConfigurationOptions), 
                default(SerializationLevel), 
                overrides);
            // This serializer reads only the outer project file. A second serializer is made below
            // for the manifest.
            XmlSerializer deserializer = new XmlSerializer(typeof(ProjectSerialization), overrides);

            // read the file
            using (var fs = System.IO.File.OpenRead(projectFileName))
            {
                // deserialize
                var projSerial = (ProjectSerialization)deserializer.Deserialize(fs);
                // if no deployment model specific XML, we're done
                if (projSerial.DeploymentModel == DeploymentModel.Project)
                {
                    // read manifest
                    string raw = projSerial.DeploymentModelSpecificXmlNode.InnerXml;
                    // The manifest is decrypted only when its text mentions
                    // EncryptAllWithPassword. Otherwise the inner XML is deserialized as it
                    // stands, and the password is never used.
                    if (raw.IndexOf("EncryptAllWithPassword", StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        // The first child is the encrypted element carrying the Salt and IV
                        // attributes and the base64 cipher text. If there is no child, the raw
                        // text is deserialized as is.
                        if (projSerial.DeploymentModelSpecificXmlNode.FirstChild != null)
                        {
                            raw = DecryptManifestXml(projSerial.DeploymentModelSpecificXmlNode.FirstChild, projectPassword);
                        }
                    }
                    deserializer = new XmlSerializer(typeof(ProjectManifest));
                    using (StringReader reader = new StringReader(raw))
                    {
                        ProjectManifest manifest = (ProjectManifest)deserializer.Deserialize(reader);
                        return new ProjectBundle(projSerial, manifest);
                    }
                }
                // There is no manifest outside the project model. Callers must not touch Manifest
                // in that case.
                return new ProjectBundle(projSerial, null);
            }
        }

        /// <summary>
        /// Decrypts and node that has been encrypted..
        /// </summary>
        /// <param name="encryptedNode">
        /// The node that is encrypted.
        /// </param>
        /// <param name="password">
        /// The password to use.
        /// </param>
        /// <returns>
        /// The decrypted xml.
        /// </returns>
        /// <exception cref="InvalidDataException">
        /// Thrown when the Salt, IV, or Xml are invalid for the manifest type.
        /// </exception>
        /// <exception cref="PackageEncryptedException">
        /// Thrown when the password does not match the one used to encrypt it.
        /// </exception>
        [Localizable(false)]
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive")]
        internal static string DecryptManifestXml(XmlNode encryptedNode, string password)
        {
            var saltAttr = FindAttribute(encryptedNode, "Salt");
            var ivAttr = FindAttribute(encryptedNode, "IV");

            // Both attributes are required for key derivation and the decryptor, so their absence
            // is treated as invalid data, not as a wrong password.
            if (saltAttr == null || ivAttr == null)
            {
                throw new InvalidDataException("Invalid manifest data");
            }

            byte[] bkey, biv;
            try
            {
                // The salt and IV are stored in base64. Malformed text is reported as invalid
                // data, not as a wrong password.
                bkey = Convert.FromBase64String(saltAttr.Value);
                biv = Convert.FromBase64String(ivAttr.Value);
            }
            catch (FormatException formatException)
            {
                throw new InvalidDataException("Invalid manifest data", formatException);
            }

            using (TripleDESCryptoServiceProvider provider = new TripleDESCryptoServiceProvider())
            {
                provider.IV = biv;
                using (PasswordDeriveBytes derive = new PasswordDeriveBytes(password, bkey))
                {
                    // The salt feeds PasswordDeriveBytes and the IV is also passed to
                    // CryptDeriveKey. A 192-bit TripleDES key comes from the password with SHA1,
                    // so both the salt and the IV must match the ones used at encryption, or the
                    // key will differ.
                    provider.Key = derive.CryptDeriveKey("TripleDES", "SHA1", 192, provider.IV);

                    byte[] buffer;
                    try
                    {
                        // The element text holds the base64 cipher text.
                        buffer = Convert.FromBase64String(encryptedNode.InnerText);
                    }
                    catch (FormatException formatException)
                    {
                        throw new InvalidDataException("Invalid manifest data", formatException);
                    }
                    // A wrong password usually shows up as a padding failure during decryption.
                    // That failure, or an ArgumentException, is reported as
                    // PackageEncryptedException rather than as corrupt data.
                    try
                    {
                        using (MemoryStream cipherStream = new MemoryStream(buffer))
                        {
                            using (CryptoStream decryptStream = new CryptoStream(cipherStream, provider.CreateDecryptor(), CryptoStreamMode.Read))
                            {
                                using (StreamReader plainReader = new StreamReader(decryptStream, Encoding.UTF8))
                                {
                                    return plainReader.ReadToEnd();
                                }
                            }
                        }
                    }
                    catch (CryptographicException)
                    {
                        // The password does not match the one used for encryption.
                        throw new PackageEncryptedException();
                    }
                    catch (ArgumentException)
                    {
                        // The password does not match the one used for encryption.
                        throw new PackageEncryptedException();
                    }
                }
            }
        }

        /// <summary>
        /// Finds the first attribute with a given name.
        /// </summary>
        /// <param name="node">
        /// The node.
        /// </param>
        /// <param name="attributeName">
        /// The attribute name.
        /// </param>
        /// <returns>
        /// The first attribute found with the name or null.
        /// </returns>
        internal static XmlAttribute FindAttribute(XmlNode node, string attributeName)
        {
            var attributes = node.Attributes;
            if (attributes == null)
            {
                return null;
            }
            // The comparison uses the local name and ignores case, so a prefixed "DTS:Salt"
            // matches the name "Salt".
            return attributes.OfType<XmlAttribute>().FirstOrDefault(x => string.Equals(x.LocalName, attributeName, StringComparison.OrdinalIgnoreCase));
        }

        // *******************************************************************

        // *******************************************************************
        /// <summary>
        /// Holds the pertinent data to read a project manifest.
        /// </summary>
        private class ProjectBundle
        {

            // *******************************************************************
            #region Constructor

            public ProjectBundle(ProjectSerialization project, ProjectManifest manifest)
            {
                Manifest = manifest;
                Project = project;
            }

            #endregion
            // *******************************************************************

            // *******************************************************************
            #region Public Properties

            public ProjectSerialization Project
            {
                // The outer project file, always present.
                get; private set;
            }

            public ProjectManifest Manifest
            {
                // Null when the project is not in the project deployment model.
                get; private set;
            }

            #endregion
            // *******************************************************************
        }
        #endregion

    }
}
