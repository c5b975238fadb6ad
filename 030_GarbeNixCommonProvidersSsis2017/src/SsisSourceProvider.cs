/*
 * Lets the provider framework work with SSIS packages and projects. It opens packages, projects
 * and compiled projects to test a password, lists the packages stored on an SQL Server or SSIS
 * server instance, and records a package's protection level. It also gets or sets values deep
 * inside a loaded package or project through a dotted path. Password checks pass a
 * DtsPasswordEvents sink into the load, so a wrong password shows up either as a flagged error
 * event or as a DtsException with a known code. Path access strips one segment per recursive call
 * of LocatePropertyValue, and three small bracket-aware parsers split the segments and pull out
 * the bracketed keys.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using log4net;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Sql.Exceptions;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;
using DtsException = Microsoft.SqlServer.Dts.Runtime.DtsException;

namespace GarbeNix.Common.Providers.Ssis2017
{
    [Export(typeof(ISsisSourceProvider))]
    public class SsisSourceProvider : SsisSourceProviderBase
    {
        /// <summary>
        /// Handed to the base class as the allowed versions; IsCatalogAvailable and the version
        /// stamped on listed packages are both derived from it.
        /// </summary>
        private static SqlServerVersion[] Version = { SqlServerVersion.Sql2017};

        private static readonly ILog Logger = LogManager.GetLogger(typeof(SsisSourceProvider));

        public SsisSourceProvider(IPackageHelper packageHelper)
            : base(Version, new SsisCatalogWrapper(), new SsisProjectWrapper(), packageHelper)
        {
        }

        public SsisSourceProvider()
            : this(new PackageHelper())
        {
        }

        /// <summary>
        /// Compares enum values, so the result depends on the numeric order of SqlServerVersion
        /// members rather than on their names.
        /// </summary>
        public override bool IsCatalogAvailable => AllowedVersions.Any(x => x >= SqlServerVersion.Sql2012);

        public override object LoadPackage(FileSystemObject fileSystemObject)
        {
            return PackageLoader.LoadPackage(fileSystemObject, 0);
        }

        public override object LoadPackage(
            FileSystemObject fileSystemObject,
            out object associatedProject)
        {
            return PackageLoader.LoadPackage(fileSystemObject, 0, out associatedProject);
        }

        /// <summary>
        /// Types are tried in a fixed order: package or executable template, then project, then
        /// compiled project. A file that matches none of them is reported as Invalid, not as an
        /// error.
        /// </summary>
        public override PasswordValidationState CheckPasswordFor(FileSystemObject fileSystemObject)
        {
            if (IsPackageOrExecutableTemplate(fileSystemObject))
            {
                return CheckPackagePassword(fileSystemObject);
            }

            if (IsProject(fileSystemObject))
            {
                return CheckProjectPassword(fileSystemObject);
            }

            if (IsCompiledProject(fileSystemObject))
            {
                return CheckCompiledProjectPassword(fileSystemObject);
            }

            return PasswordValidationState.Invalid;
        }

        /// <summary>
        /// Succeeds only if ProjectReader can open the project with the given password. The reader
        /// is disposed straight away because only the outcome of opening matters. Exceptions other
        /// than PackageEncryptedException propagate to the caller.
        /// </summary>
        private static PasswordValidationState CheckProjectPassword(FileSystemObject fileSystemObject)
        {
            try
            {
                using (
                    ProjectReader.Read(
                        fileSystemObject.FullPath,
                        fileSystemObject.Password,
                        new Dictionary<string, string>(),
                        null))
                {
                    return PasswordValidationState.Valid;
                }
            }
            catch (PackageEncryptedException)
            {
                // Invalid password.
                return PasswordValidationState.Invalid;
            }
        }

        /// <summary>
        /// A password can be judged wrong in two ways: the load fails with one specific
        /// DtsException code, or the load succeeds but the event sink saw its flagged error. Any
        /// other DtsException is rethrown unchanged.
        /// </summary>
        private static PasswordValidationState CheckCompiledProjectPassword(FileSystemObject fileSystemObject)
        {
            var events = new DtsPasswordEvents();

            try
            {
                using (Project.OpenProject(
                    fileSystemObject.FullPath,
                    fileSystemObject.Password,
                    events))
                {
                    return events.HadInvalidPasswordNodes
                        ? PasswordValidationState.Invalid
                        : PasswordValidationState.Valid;
                }
            }
            catch (DtsException ex)
            {
                if (ex.ErrorCode == -1073659849L)
                    return PasswordValidationState.Invalid;
                throw;
            }
        }

        /// <summary>
        /// Same two-way password test as for compiled projects, but the package is opened through
        /// PackageLoader with the event sink attached.
        /// </summary>
        private static PasswordValidationState CheckPackagePassword(FileSystemObject fileSystemObject)
        {
            var events = new DtsPasswordEvents();

            try
            {
                using (PackageLoader.LoadPackage(fileSystemObject, 0, events))
                {
                    return events.HadInvalidPasswordNodes
                        ? PasswordValidationState.Invalid
                        : PasswordValidationState.Valid;
                }
            }
            catch (DtsException ex)
            {
                if (ex.ErrorCode == -1073659849L)
                    return PasswordValidationState.Invalid;
                throw;
            }
        }

        /// <summary>
        /// Loads all packages from an SQL server instance.
        /// </summary>
        /// <param name="fileSystemObject"></param>
        /// <returns></returns>
        protected override IEnumerable<FileSystemObject> LoadSqlServerInstanceChildren(FileSystemObject fileSystemObject)
        {
            SqlConnectionStringBuilder sqlConnection = null;
            // The three parse failures the builder can raise are swallowed here, so every
            // malformed string ends in the single localized InvalidOperationException below.
            try
            {
                sqlConnection = new SqlConnectionStringBuilder(fileSystemObject.ConnectionString);
            }
            catch (ArgumentException) { }
            catch (KeyNotFoundException) { }
            catch (FormatException) { }

            if (sqlConnection == null)
                throw new InvalidOperationException(Strings.Ssis2012SourceProvider_The_connection_string_was_not_valid_);

            // Packages on an SSIS server are listed by machine name alone. Otherwise the data
            // source is used, and user name and password are passed only when integrated security
            // is off, so Windows authentication sends nulls.
            PackageInfos infos = fileSystemObject.Location == PackageLocation.SsisServer
                ? PackageLoader.ApplicationInstance.GetDtsServerPackageInfos(
                    fileSystemObject.FullPath,
                    sqlConnection.MachineName())
                : PackageLoader.ApplicationInstance.GetPackageInfos(
                    fileSystemObject.FullPath,
                    sqlConnection.DataSource,
                    sqlConnection.IntegratedSecurity ? null : sqlConnection.UserID,
                    sqlConnection.IntegratedSecurity ? null : sqlConnection.Password);

            foreach (PackageInfo packageInfo in infos)
            {
                var path = Path.Combine(packageInfo.Folder, packageInfo.Name);

                // Exact equality with Folder is tested, so only an entry whose flags are exactly
                // Folder becomes a directory and everything else is listed as a file.
                var fileSystemObjectType = packageInfo.Flags == DTSPackageInfoFlags.Folder
                    ? FileSystemObjectType.Directory
                    : FileSystemObjectType.File;

                // Each child keeps the parent's location and connection string and uses the
                // creation date for both date arguments. It is stamped with the highest allowed
                // version, which is Sql2017 for this provider.
                yield return new FileSystemObject(
                    path,
                    packageInfo.Name,
                    0,
                    fileSystemObjectType,
                    packageInfo.CreationDate,
                    packageInfo.CreationDate,
                    true,
                    null,
                    fileSystemObject.Location)
                {
                    ConnectionString = fileSystemObject.ConnectionString,
                    SqlServerVersion =
                        AllowedVersions.OrderByDescending(x => x).First(),
                    IsSqlServerVersionKnown = true
                };
            }
        }

        /// <summary>
        /// Sets the protection level on the passed object instead of returning it. A null argument
        /// is silently ignored.
        /// </summary>
        protected override void AssignVersionedPackageProtectionLevel(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
                return;

            try
            {
                using (var package = PackageLoader.LoadPackage(
                    fileSystemObject,
                    0))
                {
                    fileSystemObject.PackageProtectionLevel = ConvertProtectionLevel(package.ProtectionLevel);
                }
            }
            catch (DtsException ex)
            {
                // Three known load failures are turned into protection levels instead of errors.
                // One stores the raw value -1, which is not necessarily a named member. The
                // wrong-password code used by the password checks maps to EncryptAllWithPassword,
                // and another code maps to ServerStorage. Every other code is rethrown.
                switch (ex.ErrorCode)
                {
                    case -1073676250:
                        fileSystemObject.PackageProtectionLevel = (SsisPackageProtectionLevel)(-1);
                        break;
                    case -1073659849:
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptAllWithPassword;
                        break;
                    case -1073659807:
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.ServerStorage;
                        break;
                    default:
                        throw;
                }
            }
        }

        /// <summary>
        /// Maps each runtime protection level to the member of the same name. A value outside these
        /// six throws instead of defaulting.
        /// </summary>
        private static SsisPackageProtectionLevel ConvertProtectionLevel(DTSProtectionLevel protectionLevel)
        {
            switch (protectionLevel)
            {
                case DTSProtectionLevel.DontSaveSensitive:
                    return SsisPackageProtectionLevel.DontSaveSensitive;
                case DTSProtectionLevel.EncryptSensitiveWithUserKey:
                    return SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                case DTSProtectionLevel.EncryptSensitiveWithPassword:
                    // Password-encrypted sensitive data is reported as its own level, distinct
                    // from the user-key level.
                    return SsisPackageProtectionLevel.EncryptSensitiveWithPassword;
                case DTSProtectionLevel.EncryptAllWithPassword:
                    return SsisPackageProtectionLevel.EncryptAllWithPassword;
                case DTSProtectionLevel.EncryptAllWithUserKey:
                    return SsisPackageProtectionLevel.EncryptAllWithUserKey;
                case DTSProtectionLevel.ServerStorage:
                    return SsisPackageProtectionLevel.ServerStorage;
                default:
                    throw new ArgumentOutOfRangeException(nameof(protectionLevel));
            }
        }

        /// <summary>
        /// A target that is not a DtsObject is ignored without error, so a set on such an object
        /// does nothing.
        /// </summary>
        public override void SetProperty(object project, object dtsObject, string propertyPath, object value)
        {
            var typedDtsObject = dtsObject as DtsObject;
            if (typedDtsObject != null)
                LocatePropertyValue(project, typedDtsObject, propertyPath, true, value);
        }

        /// <summary>
        /// Returns null both for a non-DtsObject target and for a path that resolves to nothing, so
        /// callers cannot tell the two apart.
        /// </summary>
        public override object GetProperty(object project, object dtsObject, string propertyPath)
        {
            var typedDtsObject = dtsObject as DtsObject;
            return typedDtsObject == null ? null : LocatePropertyValue(project, typedDtsObject, propertyPath, false, null);
        }

        /// <summary>
        /// Uses the same resolution as GetProperty, so an empty path returns the starting object
        /// itself and a PROPERTIES segment returns a value rather than an object.
        /// </summary>
        public override object GetObject(object project, object dtsObject, string objectPath)
        {
            var typedDtsObject = dtsObject as DtsObject;
            return typedDtsObject == null ? null : LocatePropertyValue(project, typedDtsObject, objectPath, false, null);
        }

        /// <summary>
        /// Resolves one path segment per call and recurses on the rest. For
        /// "Package.Variables[User::X].Properties[Value]" the PACKAGE branch drops the first
        /// segment. The VARIABLES branch then locks "User::X" and recurses, and PROPERTIES reads or
        /// writes "Value". Keywords are matched with case-insensitive StartsWith, so an executable
        /// whose name begins with a keyword is caught by that keyword's branch first. Branch order
        /// matters for that reason.
        /// </summary>
        [Localizable(false)]
        private static object LocatePropertyValue(
            object project,
            DtsObject dtsObject,
            string propertyPath,
            bool isSet,
            object value)
        {
            // Base case of the recursion: once the path is used up, the object reached is the
            // result.
            if (string.IsNullOrEmpty(propertyPath))
                return dtsObject;

            // Runs again on every recursive call; this is harmless because the first pass has
            // already turned every top-level backslash into a period.
            propertyPath = ReplaceZeroLevelBackslashes(propertyPath);

            object result = null;
            var thisLevel = propertyPath;
            var nextLevel = string.Empty;
            // Only a period outside brackets splits the path, so a key such as "Variables[a.b]"
            // stays one segment. A leading period gives an empty first segment, which is skipped
            // by recursing on the remainder.
            if (propertyPath.Contains("."))
            {
                int firstZeroLevelPeriod = FindFirstZeroLevelPeriod(propertyPath);
                if (firstZeroLevelPeriod > -1)
                {
                    thisLevel = propertyPath.Substring(0, firstZeroLevelPeriod);
                    nextLevel = propertyPath.Substring(firstZeroLevelPeriod + 1, propertyPath.Length - (firstZeroLevelPeriod + 1));
                    if (thisLevel.Length == 0)
                    {
                        return LocatePropertyValue(project, dtsObject, nextLevel, isSet, value);
                    }
                }
            }

            // Only checks that the current object is a Package and consumes the segment, so the
            // rest of the path resolves against the same object.
            if (thisLevel.StartsWith("PACKAGE", StringComparison.OrdinalIgnoreCase))
            {
                if (!(dtsObject is Package))
                    throw new ArgumentException("The initial object must be of type Package.", nameof(dtsObject));

                return LocatePropertyValue(project, dtsObject, nextLevel, isSet, value);
            }

            // Switches the current object to the separate project argument, which must be a
            // Project; the dtsObject passed in is dropped from here on.
            if (thisLevel.StartsWith("PROJECT", StringComparison.OrdinalIgnoreCase))
            {
                var projectObject = project as Project;
                if (projectObject == null)
                    throw new ArgumentException("The initial object must be of type Project.", nameof(dtsObject));

                return LocatePropertyValue(project, projectObject, nextLevel, isSet, value);
            }

            // The bracketed key picks a parameter from the package's collection if the current
            // object is a Package, otherwise from the project's.
            if (thisLevel.StartsWith("PARAMETERS", StringComparison.OrdinalIgnoreCase))
            {
                var dtsPackage = dtsObject as Package;
                var dtsProject = dtsObject as Project;
                if (dtsPackage == null && dtsProject == null)
                    throw new ArgumentException(
                        "Object must be of type Package or Project to reference parameters.",
                        nameof(dtsObject));

                Parameters parameters = dtsPackage != null ? dtsPackage.Parameters : dtsProject.Parameters;

                var key = GetParameterValueFrom(thisLevel);

                return LocatePropertyValue(project, parameters[key], nextLevel, isSet, value);
            }

            // The variable stays locked for read while the rest of the path is resolved against
            // it, including any write under a PROPERTIES segment, and is unlocked before the
            // result is returned.
            if (thisLevel.StartsWith("VARIABLES", StringComparison.OrdinalIgnoreCase))
            {
                var dtsContainer = dtsObject as DtsContainer;
                if (dtsObject as DtsContainer == null)
                    throw new ArgumentException("Object must be of type DtsContainer to reference variables.", nameof(dtsObject));

                Variables variables = null;
                string key = GetParameterValueFrom(thisLevel);

                dtsContainer.VariableDispenser.LockOneForRead(key, ref variables);
                result = LocatePropertyValue(project, variables[key], nextLevel, isSet, value);
                variables.Unlock();

                return result;
            }

            // A terminal segment: any text after a PROPERTIES segment is ignored. A set writes the
            // value and then returns the value read back, so callers see whatever the object
            // actually stored after conversion.
            if (thisLevel.StartsWith("PROPERTIES", StringComparison.OrdinalIgnoreCase))
            {
                var propertyObject = dtsObject as IDTSPropertiesProvider;
                string key = GetParameterValueFrom(thisLevel);

                if (propertyObject != null)
                {
                    DtsProperty property = propertyObject.Properties[key];

                    if (isSet)
                    {
                        // A Variable's value is converted to the variable's own DataType. Other
                        // objects are converted to the declared type of the DTS property.
                        var variable = dtsObject as Variable;
                        if (variable != null)
                            property.SetValue(
                                variable,
                                Convert.ChangeType(value, variable.DataType));
                        else
                            property.SetValue(
                                dtsObject,
                                Convert.ChangeType(value, propertyObject.Properties[key].Type));
                    }

                    return property.GetValue(dtsObject);
                }

                // if the dtsObject does not implement IDTSPropertiesProvider, use native reflection
                PropertyInfo propertyInfo = dtsObject.GetType().GetProperty(
                    key,
                    BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);

                if (propertyInfo == null)
                    throw new ArgumentException(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            "Could not find a property '{0}' on object type '{1}'",
                            key,
                            dtsObject.GetType().Name));

                if (isSet)
                {
                    MethodInfo setMethod = propertyInfo.GetSetMethod(true);

                    if (setMethod == null)
                        throw new ArgumentException(
                            string.Format(
                                CultureInfo.CurrentCulture,
                                "Property '{0}' on object type '{1}' cannot be set",
                                key,
                                dtsObject.GetType().Name));

                    // Convert.ChangeType throws if the value cannot be converted to the property
                    // type, so a failed conversion surfaces before the setter runs.
                    setMethod.Invoke(dtsObject, new[] {Convert.ChangeType(value, propertyInfo.PropertyType)});
                }

                MethodInfo getMethod = propertyInfo.GetGetMethod(true);

                if (getMethod == null)
                    throw new ArgumentException(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            "Property '{0}' on object type '{1}' cannot be read",
                            key,
                            dtsObject.GetType().Name));

                return getMethod.Invoke(dtsObject, new object[] { });
            }

            // On a package the key indexes Connections directly. On a project the shortest
            // StreamName that starts with the key wins, case-insensitively. For key "Src" with
            // streams "Src.conmgr" and "SrcOld.conmgr", the shorter "Src.conmgr" is chosen. No
            // match returns null instead of throwing.
            if (thisLevel.StartsWith("CONNECTIONS", StringComparison.OrdinalIgnoreCase))
            {
                string connIndex = GetParameterValueFrom(thisLevel);

                var package = dtsObject as Package;
                if (package != null)
                {
                    return LocatePropertyValue(project, package.Connections[connIndex], nextLevel, isSet, value);
                }
                var projectObject = dtsObject as Project;
                if (projectObject != null)
                {
                    var connectionManager = 
                        projectObject.ConnectionManagerItems.OrderBy(x => x.StreamName.Length)
                            .FirstOrDefault(x => x.StreamName.StartsWith(connIndex, StringComparison.OrdinalIgnoreCase));

                    return connectionManager == null ? 
                        null : 
                        LocatePropertyValue(project, connectionManager.ConnectionManager, nextLevel, isSet, value);
                }
                throw new ArgumentException("Object must be of type Package or Project to reference Connections.", nameof(dtsObject));
            }

            // The bracketed key indexes the EventHandlers collection of any EventsProvider, such
            // as a package or container.
            if (thisLevel.StartsWith("EVENTHANDLERS", StringComparison.OrdinalIgnoreCase))
            {
                var eventsProvider = dtsObject as EventsProvider;
                if (eventsProvider == null)
                    throw new ArgumentException("Object must be of type EventsProvider to reference events.", nameof(dtsObject));

                string eventIndex = GetParameterValueFrom(thisLevel);

                return LocatePropertyValue(project, eventsProvider.EventHandlers[eventIndex], nextLevel, isSet, value);
            }

            // Fallback: the whole segment is taken as the name of a task or container inside the
            // current sequence, with no brackets parsed.
            var sequence = dtsObject as IDTSSequence;
            if (sequence == null)
                throw new ArgumentException("Object must be of type IDTSSequence to reference other tasks or containers.", nameof(dtsObject));

            if (sequence.Executables.Contains(thisLevel))
            {
                return LocatePropertyValue(project, sequence.Executables[thisLevel], nextLevel, isSet, value);
            }

            // An unknown name is skipped and the rest of the path is resolved against the same
            // object. An unknown last segment yields null.
            if (nextLevel.Length > 0)
                result = LocatePropertyValue(project, dtsObject, nextLevel, isSet, value);

            return result;
        }

        /// <summary>
        /// Returns the text between the first '[' and its matching ']', keeping nested brackets.
        /// For "Variables[a[b]c]" the inner ']' only lowers the depth, and the result is "a[b]c".
        /// Without an opening bracket, or when the closing bracket never comes, the result is the
        /// empty string.
        /// </summary>
        private static string GetParameterValueFrom(string propertyPath)
        {
            var arrayCloseLevel = 0;
            var bIndexerStarted = false;
            var parameterValue = new StringBuilder();
            foreach (char c in propertyPath)
            {
                if (bIndexerStarted == false && c == '[')
                {
                    bIndexerStarted = true; continue;
                }
                else if (bIndexerStarted && c == ']' && arrayCloseLevel == 0)
                {
                    return parameterValue.ToString();
                }

                if (bIndexerStarted == false)
                    continue;

                parameterValue.Append(c);

                switch (c)
                {
                    case '[':
                        arrayCloseLevel++;
                        continue;
                    case ']':
                        arrayCloseLevel--;
                        break;
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Bracket depth rises at '[' and falls at ']', and only a period at depth zero counts. For
        /// "Variables[x.y].Value" the period inside the brackets is skipped and the index of the
        /// later one is returned. The result is -1 when no such period exists.
        /// </summary>
        private static int FindFirstZeroLevelPeriod(string propertyPath)
        {
            int level = 0;
            for (int i = 0; i < propertyPath.Length; i++)
            {
                switch (propertyPath[i])
                {
                    case '[':
                        level++;
                        break;
                    case ']':
                        level--;
                        break;
                    case '.':
                        if (level == 0)
                        {
                            return i;
                        }
                        break;
                }
            }
            return -1;
        }

        /// <summary>
        /// Makes a backslash outside brackets act as a segment separator, so "Package\Variables[X]"
        /// resolves like "Package.Variables[X]". A backslash inside brackets, such as in a key, is
        /// kept unchanged.
        /// </summary>
        private static string ReplaceZeroLevelBackslashes(string propertyPath)
        {
            var sb = new StringBuilder();
            int level = 0;
            foreach (char c in propertyPath)
            {
                switch (c)
                {
                    case '[':
                        level++;
                        sb.Append('[');
                        break;
                    case ']':
                        level--;
                        sb.Append(']');
                        break;
                    case '\\':
                        sb.Append(level == 0 ? '.' : '\\');
                        break;
                    default:
                        sb.Append(c);
                        break;
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Event sink passed into a package or project load during password checks. Only OnError
        /// records anything; every other callback does nothing, and OnQueryCancel never asks for
        /// cancellation.
        /// </summary>
        private class DtsPasswordEvents : IDTSEvents
        {
            /// <summary>
            /// Starts false for each new sink and is never reset once set, so one sink instance
            /// covers exactly one load.
            /// </summary>
            public bool HadInvalidPasswordNodes
            {
                get; private set;
            }

            public void OnPreValidate(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPostValidate(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPreExecute(Executable exec, ref bool fireAgain)
            {
            }

            public void OnPostExecute(Executable exec, ref bool fireAgain)
            {
            }

            public void OnWarning(
                DtsObject source,
                int warningCode,
                string subComponent,
                string description,
                string helpFile,
                int helpContext,
                string idofInterfaceWithError)
            {
            }

            public void OnInformation(
                DtsObject source,
                int informationCode,
                string subComponent,
                string description,
                string helpFile,
                int helpContext,
                string idofInterfaceWithError,
                ref bool fireAgain)
            {
            }

            public bool OnError(
                DtsObject source,
                int errorCode,
                string subComponent,
                string description,
                string helpFile,
                int helpContext,
                string idofInterfaceWithError)
            {
                // Only this one error code flags the password as wrong; any other error is ignored
                // by the sink.
                if (errorCode == -1073659809)
                {
                    HadInvalidPasswordNodes = true;
                }
                return false;
            }

            public void OnTaskFailed(TaskHost taskHost)
            {
            }

            public void OnProgress(
                TaskHost taskHost,
                string progressDescription,
                int percentComplete,
                int progressCountLow,
                int progressCountHigh,
                string subComponent,
                ref bool fireAgain)
            {
            }

            public bool OnQueryCancel()
            {
                return false;
            }

            public void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget)
            {
            }

            public void OnExecutionStatusChanged(
                Executable exec,
                DTSExecStatus newStatus,
                ref bool fireAgain)
            {
            }

            public void OnVariableValueChanged(
                DtsContainer dtsContainer,
                Variable variable,
                ref bool fireAgain)
            {
            }

            public void OnCustomEvent(
                TaskHost taskHost,
                string eventName,
                string eventText,
                ref object[] arguments,
                string subComponent,
                ref bool fireAgain)
            {
            }
        }
    }
}
