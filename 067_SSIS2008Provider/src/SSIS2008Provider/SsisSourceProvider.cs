/*
 * Gives SQL Server 2008 level SSIS access for a package browser: it loads packages through
 * PackageLoader, lists the packages and folders under a server entry, checks whether a package
 * loads with the password at hand, and finds a package's protection level. Reading and writing
 * values on a loaded package goes through GetObjectProperty, which walks a path such as
 * Package.Variables[User::X].Properties[Value] one segment at a time and recurses into each child
 * object. The path is first normalized by NormalizePropertyPathString, then split by
 * FindFirstZeroLevelPeriod, and bracketed names are read by ExtractExpressionInBrackets, so
 * periods and backslashes inside brackets stay part of a name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Providers.Ssis;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;
using log4net;
using SqlConnectionStringBuilder = System.Data.SqlClient.SqlConnectionStringBuilder;

namespace SSIS2008Provider
{
    /// <summary>
    /// MEF exports the class as an ISsisSourceProvider; since no constructor is marked as
    /// importing, composition uses the parameterless one.
    /// </summary>
    [Export(typeof(ISsisSourceProvider))]
    public class SsisSourceProvider : SsisSourceProviderBase
    {
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields", Justification = "Is used in other versions...")]
        private static readonly ILog Log = LogManager.GetLogger(typeof(SsisSourceProvider).FullName);
        private const SqlServerVersion Version = SqlServerVersion.Sql2008;

        /// <summary>
        /// Lets callers supply their own package helper; the catalog and project wrappers are
        /// always new instances.
        /// </summary>
        public SsisSourceProvider(IPackageHelper packageHelper)
            : base(Version, new SsisCatalogWrapper(), new SsisProjectWrapper(), packageHelper)
        { }

        public SsisSourceProvider()
            : this(new PackageHelper())
        { }

        /// <summary>
        /// True only when AllowedVersions holds a version of 2012 or later; if Sql2008 is the only
        /// allowed version, this is false.
        /// </summary>
        public override bool IsCatalogAvailable => AllowedVersions.Any(x => x >= SqlServerVersion.Sql2012);

        public override object LoadPackage(FileSystemObject fileSystemObject)
        {
            return PackageLoader.LoadPackage(fileSystemObject, 0);
        }

        public override object LoadPackage(FileSystemObject fileSystemObject, out object associatedProject)
        {
            return PackageLoader.LoadPackage(fileSystemObject, 0, out associatedProject);
        }

        [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "package", Justification = "Necessary to test if pkg needs password.")]
        public override PasswordValidationState CheckPasswordFor(FileSystemObject fileSystemObject)
        {
            // Only packages and executable templates can be checked; any other object is reported
            // as Invalid rather than throwing.
            if (IsPackageOrExecutableTemplate(fileSystemObject))
            {
                return CheckPackagePassword(fileSystemObject);
            }

            return PasswordValidationState.Invalid;
        }

        /// <summary>
        /// Event sink handed to the package loader during a password check. Every callback is empty
        /// except OnError, which records one error code, and OnQueryCancel, which returns false so
        /// loading is never asked to stop.
        /// </summary>
        private class PasswordDetectionEvents : IDTSEvents
        {
            public bool HadInvalidPasswordNodes { get; private set; }

            #region Implementation of IDTSEvents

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

            public void OnWarning(DtsObject source, int warningCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError)
            {
            }

            public void OnInformation(DtsObject source, int informationCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError, ref bool fireAgain)
            {
            }

            public bool OnError(DtsObject source, int errorCode, string subComponent, string description, string helpFile, int helpContext, string idofInterfaceWithError)
            {
                // Only this one code sets the flag; other errors are ignored. The flag is never
                // reset, so each check needs a new instance.
                if (errorCode == -1073659809)
                {
                    HadInvalidPasswordNodes = true;
                }
                return false;
            }

            public void OnTaskFailed(TaskHost taskHost)
            {
            }

            public void OnProgress(TaskHost taskHost, string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain)
            {
            }

            public bool OnQueryCancel()
            {
                return false;
            }

            public void OnBreakpointHit(IDTSBreakpointSite breakpointSite, BreakpointTarget breakpointTarget)
            {
            }

            public void OnExecutionStatusChanged(Executable exec, DTSExecStatus newStatus, ref bool fireAgain)
            {
            }

            public void OnVariableValueChanged(DtsContainer dtsContainer, Variable variable, ref bool fireAgain)
            {
            }

            public void OnCustomEvent(TaskHost taskHost, string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain)
            {
            }

            #endregion
        }

        private static PasswordValidationState CheckPackagePassword(FileSystemObject fileSystemObject)
        {
            // A new sink per call, so the flag starts false for every package checked.
            var pvess = new PasswordDetectionEvents();
            try
            {
                // The package is disposed at once; only what the load raises matters. The result
                // is Invalid if the sink saw its code or the load threw the one DtsException code
                // below, and Valid otherwise.
                using (PackageLoader.LoadPackage(fileSystemObject, 0, pvess))
                { }
                return pvess.HadInvalidPasswordNodes ? PasswordValidationState.Invalid : PasswordValidationState.Valid;
            }
            catch (DtsException ex)
            {
                // This is the same code that AssignVersionedPackageProtectionLevel maps to
                // EncryptSensitiveWithPassword. Any other DtsException propagates to the caller.
                if (ex.ErrorCode == -1073659849)
                {
                    return PasswordValidationState.Invalid;
                }
                throw;
            }
        }

        /// <summary>
        /// Because this is an iterator, nothing runs until enumeration starts, so an invalid
        /// connection string throws on the first MoveNext, not when the method is called.
        /// </summary>
        protected override IEnumerable<FileSystemObject> LoadSqlServerInstanceChildren(FileSystemObject fileSystemObject)
        {
            SqlConnectionStringBuilder builder = null;

            // The three exception types the builder raises on a malformed string are swallowed
            // here, so that all of them become the single InvalidOperationException below.
            try
            {
                builder = new SqlConnectionStringBuilder(fileSystemObject.ConnectionString);
            }
            catch (ArgumentException)
            { }
            catch (KeyNotFoundException)
            { }
            catch (FormatException)
            { }

            if (builder == null)
            {
                throw new InvalidOperationException(Strings.Ssis2012SourceProvider_The_connection_string_was_not_valid_);
            }

            // Server storage is listed through GetDtsServerPackageInfos using only the machine
            // name. Any other location uses GetPackageInfos with the data source, and with
            // integrated security the user and password are passed as null.
            PackageInfos packageInfos = fileSystemObject.Location == PackageLocation.SqlServer ? new Application().GetDtsServerPackageInfos(fileSystemObject.FullPath, builder.MachineName()) : new Application().GetPackageInfos(fileSystemObject.FullPath, builder.DataSource, builder.IntegratedSecurity ? null : builder.UserID, builder.IntegratedSecurity ? null : builder.Password);
            foreach (PackageInfo pkgInfo in packageInfos)
            {
                // Builds the child path from folder and name, for example folder \Finance and name
                // Load give \Finance\Load.
                string path = System.IO.Path.Combine(pkgInfo.Folder, pkgInfo.Name);
                // An entry flagged as a folder is a folder; any other entry is a package file.
                FileSystemObjectType fType = (pkgInfo.Flags == DTSPackageInfoFlags.Folder) ? FileSystemObjectType.Folder : FileSystemObjectType.File;
                // Each child gets size 0, the creation date for both dates, and the parent's
                // connection string and location. Its version is the highest of AllowedVersions;
                // First throws if that set is empty.
                yield return new FileSystemObject(path, pkgInfo.Name, 0, fType, pkgInfo.CreationDate, pkgInfo.CreationDate, true, null, fileSystemObject.Location)
                {
                    ConnectionString = fileSystemObject.ConnectionString,
                    SqlServerVersion = AllowedVersions.OrderByDescending(x => x).First(),
                    IsSqlServerVersionKnown = true
                };
            }
        }

        /// <summary>
        /// A null object is left alone. Otherwise the package is loaded to read its real level, and
        /// when loading fails with one of three DtsException codes the level is taken from the code
        /// instead.
        /// </summary>
        protected override void AssignVersionedPackageProtectionLevel(FileSystemObject fileSystemObject)
        {
            if (fileSystemObject == null)
            {
                return;
            }

            try
            {
                // The package is disposed as soon as its level has been read.
                using (Package package = PackageLoader.LoadPackage(fileSystemObject, 0))
                {
                    fileSystemObject.PackageProtectionLevel = ConvertProtectionLevel(package.ProtectionLevel);
                }
            }
            catch (DtsException ex)
            {
                // Any code not listed is rethrown, so the level stays unset and the caller sees
                // the original exception.
                switch (ex.ErrorCode)
                {
                    case -1073659807:
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.ServerStorage;
                        break;
                    case -1073659849:
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.EncryptSensitiveWithPassword;
                        break;
                    case -1073676250:
                        fileSystemObject.PackageProtectionLevel = SsisPackageProtectionLevel.Unknown;
                        break;
                    default:
                        throw;
                }
            }
        }

        /// <summary>
        /// Each level maps to the value of the same name. An unlisted level throws.
        /// </summary>
        private static SsisPackageProtectionLevel ConvertProtectionLevel(DTSProtectionLevel protectionLevel)
        {
            switch (protectionLevel)
            {
                case DTSProtectionLevel.DontSaveSensitive:
                    return SsisPackageProtectionLevel.DontSaveSensitive;
                case DTSProtectionLevel.EncryptAllWithPassword:
                    return SsisPackageProtectionLevel.EncryptAllWithPassword;
                case DTSProtectionLevel.EncryptAllWithUserKey:
                    return SsisPackageProtectionLevel.EncryptAllWithUserKey;
                case DTSProtectionLevel.EncryptSensitiveWithPassword:
                    return SsisPackageProtectionLevel.EncryptSensitiveWithPassword;
                case DTSProtectionLevel.EncryptSensitiveWithUserKey:
                    return SsisPackageProtectionLevel.EncryptSensitiveWithUserKey;
                case DTSProtectionLevel.ServerStorage:
                    return SsisPackageProtectionLevel.ServerStorage;
                default:
                    // This exception is not a DtsException, so
                    // AssignVersionedPackageProtectionLevel does not catch it and it reaches the
                    // caller.
                    throw new ArgumentOutOfRangeException("protectionLevel");
            }
        }

        /// <summary>
        /// If the target is not a DtsObject, nothing happens and no error is raised. Otherwise the
        /// path walker runs with setValue true, and the value it reads back is discarded.
        /// </summary>
        public override void SetProperty(object project, object dtsObject, string propertyPath, object value)
        {
            var dtsObj = dtsObject as DtsObject;
            if (dtsObj != null)
            {
                GetObjectProperty(project, dtsObj, propertyPath, true, value);
            }
        }

        public override object GetProperty(object project, object dtsObject, string propertyPath)
        {
            var dtsObj = dtsObject as DtsObject;
            if (dtsObj == null)
            {
                return null;
            }

            return GetObjectProperty(project, dtsObj, propertyPath, false, null);
        }

        /// <summary>
        /// Works exactly like GetProperty: the walker returns whatever the path ends at, either an
        /// object such as a task or connection, or a property value.
        /// </summary>
        public override object GetObject(object project, object dtsObject, string objectPath)
        {
            var dtsObj = dtsObject as DtsObject;
            if (dtsObj == null)
            {
                return null;
            }

            return GetObjectProperty(project, dtsObj, objectPath, false, null);
        }

        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily", Justification = "Suggested fix is less efficient")]
        [Localizable(false)]
        private static object GetObjectProperty(object project, DtsObject dtsObject, string propertyPath, bool setValue, object value)
        {
            // An empty path ends the recursion and returns the current object, which is how a path
            // ending on a container or variable yields that object.
            if (String.IsNullOrEmpty(propertyPath))
            {
                return dtsObject;
            }

            // Backslashes outside brackets become periods, so Package\Variables[X] is read the
            // same as Package.Variables[X]. Each recursive step normalizes again, which leaves an
            // already normalized path unchanged.
            propertyPath = NormalizePropertyPathString(propertyPath);

            object returnValue = null;

            string currentPropertyPath = propertyPath;
            string remainingPropertyPath = String.Empty;

            if (propertyPath.Contains("."))
            {
                // For Package.Connections[my.conn].Properties[Name], current becomes Package and
                // remaining becomes Connections[my.conn].Properties[Name]. If every period is
                // inside brackets, the index is -1 and the whole path is one segment.
                int periodIndex = FindFirstZeroLevelPeriod(propertyPath);
                if (periodIndex > -1)
                {
                    currentPropertyPath = propertyPath.Substring(0, periodIndex);
                    remainingPropertyPath = propertyPath.Substring(periodIndex + 1, propertyPath.Length - (periodIndex + 1));
                    // A leading period or two periods in a row give an empty segment, which is
                    // skipped by continuing on the remainder with the same object.
                    if (currentPropertyPath.Length == 0)
                    {
                        return GetObjectProperty(project, dtsObject, remainingPropertyPath, setValue, value);
                    }
                }
            }

            // The keyword tests are case-insensitive prefix matches, so any segment beginning with
            // PACKAGE counts as this keyword. The segment just checks the type and keeps the same
            // object.
            if (currentPropertyPath.StartsWith("PACKAGE", StringComparison.OrdinalIgnoreCase))
            {
                if (!(dtsObject is Package))
                {
                    throw new ArgumentException("The initial object must be of type Package.", "dtsObject");
                }
                return GetObjectProperty(project, dtsObject, remainingPropertyPath, setValue, value);
            }

            if (currentPropertyPath.StartsWith("VARIABLES", StringComparison.OrdinalIgnoreCase))
            {
                var dtsContainer = dtsObject as DtsContainer;
                if ((dtsObject as DtsContainer) == null)
                {
                    throw new ArgumentException("Object must be of type DtsContainer to reference variables.", "dtsObject");
                }

                // For Variables[User::Count], the name is User::Count. The variable is locked for
                // read through the container's dispenser, the walk continues on the Variable
                // object itself, and the lock is released after the recursive call returns.
                Variables lockedVariables = null;
                var variableName = ExtractExpressionInBrackets(currentPropertyPath);
                dtsContainer.VariableDispenser.LockOneForRead(variableName, ref lockedVariables);
                returnValue = GetObjectProperty(project, lockedVariables[variableName], remainingPropertyPath, setValue, value);
                lockedVariables.Unlock();
                return returnValue;
            }

            if (currentPropertyPath.StartsWith("PROPERTIES", StringComparison.OrdinalIgnoreCase))
            {
                // Properties are read in one of two ways: through the DTS Properties collection
                // when the object provides one, or otherwise by reflection on the object's own
                // type.
                var dtsPropertyProvider = dtsObject as IDTSPropertiesProvider;
                var propertyName = ExtractExpressionInBrackets(currentPropertyPath);

                if (dtsPropertyProvider != null)
                {
                    DtsProperty dtsProperty = dtsPropertyProvider.Properties[propertyName];
                    if (setValue)
                    {
                        // A variable's value is converted to the variable's DataType, and any
                        // other object's value to the property's declared Type. Convert.ChangeType
                        // throws if the value cannot be converted.
                        if (dtsObject is Variable)
                        {
                            var dtsVariable = dtsObject as Variable;
                            dtsProperty.SetValue(dtsVariable, Convert.ChangeType(value, dtsVariable.DataType));
                        }
                        else
                        {
                            dtsProperty.SetValue(dtsObject, Convert.ChangeType(value, dtsPropertyProvider.Properties[propertyName].Type));
                        }
                    }

                    // After a set, the value is read back and returned, so callers of SetProperty
                    // and GetProperty share this path.
                    return dtsProperty.GetValue(dtsObject);
                }
                else
                {
                    // The reflection lookup also matches non-public instance properties, and the
                    // setter and getter below are allowed to be non-public as well.
                    System.Reflection.PropertyInfo propertyInfo = dtsObject.GetType().GetProperty(propertyName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                    if (propertyInfo == null)
                    {
                        throw new ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Could not find a property '{0}' on object type '{1}'", propertyName, dtsObject.GetType().Name));
                    }

                    if (setValue)
                    {
                        System.Reflection.MethodInfo setter = propertyInfo.GetSetMethod(true);
                        if (setter == null)
                        {
                            throw new ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Property '{0}' on object type '{1}' cannot be set", propertyName, dtsObject.GetType().Name));
                        }
                        setter.Invoke(dtsObject, new[] { Convert.ChangeType(value, propertyInfo.PropertyType) });
                    }

                    System.Reflection.MethodInfo getter = propertyInfo.GetGetMethod(true);
                    if (getter == null)
                    {
                        throw new ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Property '{0}' on object type '{1}' cannot be read", propertyName, dtsObject.GetType().Name));
                    }
                    // Reached on both get and set, so a set through reflection also returns the
                    // value read back.
                    return getter.Invoke(dtsObject, new object[0]);
                }
            }

            if (currentPropertyPath.StartsWith("CONNECTIONS", StringComparison.OrdinalIgnoreCase))
            {
                // Connections can only be reached from a Package; the bracketed text is used as
                // the key into its Connections collection.
                var connectionName = ExtractExpressionInBrackets(currentPropertyPath);
                var dtsPackage = dtsObject as Package;
                if (dtsPackage != null)
                {
                    return GetObjectProperty(project, dtsPackage.Connections[connectionName], remainingPropertyPath, setValue, value);
                }
                else
                {
                    throw new ArgumentException("Object must be of type Package to reference Connections.", "dtsObject");
                }
            }

            if (currentPropertyPath.StartsWith("EVENTHANDLERS", StringComparison.OrdinalIgnoreCase))
            {
                // The bracketed text, for example OnError, is used as the key into the object's
                // EventHandlers collection.
                var dtsEventProvider = dtsObject as EventsProvider;
                if (dtsEventProvider == null)
                {
                    throw new ArgumentException("Object must be of type EventsProvider to reference events.", "dtsObject");
                }

                var eventName = ExtractExpressionInBrackets(currentPropertyPath);
                return GetObjectProperty(project, dtsEventProvider.EventHandlers[eventName], remainingPropertyPath, setValue, value);
            }

            // A segment that matches no keyword is taken as the name of a task or container in the
            // current object's Executables.
            var dtsSequence = dtsObject as IDTSSequence;
            if (dtsSequence == null)
            {
                throw new ArgumentException("Object must be of type IDTSSequence to reference other tasks or containers.", "dtsObject");
            }

            // If the name is found, the walk descends into that executable. If it is not found and
            // more path remains, the segment is skipped and the walk continues on the same object.
            // A name that is not found in the last segment returns null instead of throwing.
            if (dtsSequence.Executables.Contains(currentPropertyPath))
            {
                returnValue = GetObjectProperty(project, dtsSequence.Executables[currentPropertyPath], remainingPropertyPath, setValue, value);
            }
            else if (remainingPropertyPath.Length > 0)
            {
                returnValue = GetObjectProperty(project, dtsObject, remainingPropertyPath, setValue, value);
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the text between the first '[' and its matching ']', keeping nested brackets.
        /// For Properties[[a]b], the inner '[' raises the count to 1, its ']' brings it back to 0
        /// and is kept, and the next ']' ends the scan, giving [a]b. With no '[' or no closing ']',
        /// the result is an empty string.
        /// </summary>
        private static string ExtractExpressionInBrackets(string propertyPath)
        {
            int openCount = 0;
            var quoteStarted = false;
            var sb = new StringBuilder();

            foreach (var ch in propertyPath)
            {
                if ((quoteStarted == false) && (ch == '['))
                {
                    quoteStarted = true;
                    continue;
                }

                if ((quoteStarted) && (ch == ']') && (openCount == 0))
                {
                    return sb.ToString();
                }

                if (quoteStarted)
                {
                    sb.Append(ch);
                    if (ch == '[')
                    {
                        openCount++;
                    }
                    else if (ch == ']')
                    {
                        openCount--;
                    }
                }
            }

            return string.Empty;
        }

        private static int FindFirstZeroLevelPeriod(string propertyPath)
        {
            // Tracks bracket depth so that only periods at depth 0 separate segments. For
            // Variables[A.B].Properties[Value], the period at index 11 is inside brackets and 14
            // is returned. A stray ']' drives the count below zero, so later periods are no longer
            // at depth 0.
            var bracketCount = 0;
            for (var i = 0; i < propertyPath.Length; i++)
            {
                switch (propertyPath[i])
                {
                    case '[':
                        bracketCount++;
                        break;
                    case ']':
                        bracketCount--;
                        break;
                    case '.':
                        if (bracketCount == 0)
                        {
                            return i;
                        }
                        break;
                }
            }
            return -1;
        }

        /// <summary>
        /// Only backslashes are changed, and only outside brackets: Package\Connections[a\b]
        /// becomes Package.Connections[a\b]. Bracket depth is counted the same way as in
        /// FindFirstZeroLevelPeriod.
        /// </summary>
        private static string NormalizePropertyPathString(string propertyPath)
        {
            var sb = new StringBuilder();
            int bracketOpenCount = 0;

            foreach (var ch in propertyPath)
            {
                switch (ch)
                {
                    case '[':
                        bracketOpenCount++;
                        sb.Append('[');
                        break;
                    case ']':
                        bracketOpenCount--;
                        sb.Append(']');
                        break;
                    case '\\':
                        // turn into a period if not inside brackets
                        sb.Append(bracketOpenCount == 0 ? '.' : '\\');

                        break;
                    default:
                        sb.Append(ch);
                        break;
                }
            }

            return sb.ToString();
        }
    }
}
