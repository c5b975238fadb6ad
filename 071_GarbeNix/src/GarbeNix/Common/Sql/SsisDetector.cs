/*
 * Probes the machine for the SSIS assemblies of each supported SQL Server version and reports
 * which versions are usable. GetAvailableSsisVersions calls IsSsisInstalled once per version with
 * fixed flags and keeps the versions that pass. IsSsisInstalled chooses assembly names per
 * version. For 2005 and 2008 it delegates to CheckSsisAssemblies, which looks assemblies up by
 * strong name only. From 2012 on it uses CheckAssembly, which tries the strong name and then a
 * file under the 32-bit Program Files folder. The checks run in a fixed order, stop at the first
 * mandatory assembly that is missing, and report detail through out parameters.
 */
namespace GarbeNix.Common.Sql
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using GarbeNix.Common.Enums;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// Provides ways to detect SSIS version information.
    /// </summary>
    public static class SsisDetector
    {
        /// <summary>
        /// Gets the available SSIS versions.
        /// </summary>
        /// <returns>The available SSIS versions.</returns>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate here.")]
        public static IEnumerable<SqlServerVersion> GetAvailableSsisVersions()
        {
            // A set, so a version added more than once is returned once; HashSet enumeration order
            // is not guaranteed, so callers should not rely on the order in which versions are
            // added.
            HashSet<SqlServerVersion> versions = new HashSet<SqlServerVersion>();

            // Shared by every probe below; each call reassigns it because IsSsisInstalled sets all
            // of its out parameters before doing anything else.
            bool isSsisInstalled;

            // Flags mean client tools required, DTSRuntimeWrap required and designer not probed;
            // for 2005 and 2008 this makes the Dts80 assembly mandatory, and the client tools and
            // designer results are discarded.
            if (IsSsisInstalled(SqlServerVersion.Sql2005, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2005);
            }

            if (IsSsisInstalled(SqlServerVersion.Sql2008, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2008);
            }

            // From 2012 on IsSsisInstalled does not read the client tools flag, so only
            // ManagedDTS, DTSRuntimeWrap and ScriptTask decide whether the version is added.
            if (IsSsisInstalled(SqlServerVersion.Sql2012, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2012);
            }

            if (IsSsisInstalled(SqlServerVersion.Sql2014, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2014);
            }
            
            if (IsSsisInstalled(SqlServerVersion.Sql2016, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2016);
            }

            if (IsSsisInstalled(SqlServerVersion.Sql2017, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2017);
            }

            if (IsSsisInstalled(SqlServerVersion.Sql2017, true, true, false, out _, out isSsisInstalled, out _) && isSsisInstalled)
            {
                versions.Add(SqlServerVersion.Sql2017);
            }

            // Empty, never null, when no version passes its check.
            return versions;
        }

        /// <summary>
        /// Determines if SSIS is installed or not.
        /// </summary>
        /// <param name="sqlServerVersion">The SQL Server version.</param>
        /// <param name="isCheckForClientTools">if set to <c>true</c> [is check for client tools].</param>
        /// <param name="checkForDtsRuntimeWrap">if set to <c>true</c> [not check for DTSRuntimeWrap].</param>
        /// <param name="isCheckForSsisDesigner">if set to <c>true</c> [is check for SSIS designer].</param>
        /// <param name="isClientToolsInstalled">if set to <c>true</c> [is client tools installed].</param>
        /// <param name="isSpecifiedSsisInstalled">if set to <c>true</c> [is SSIS installed].</param>
        /// <param name="isSsisDesignerInstalled">if set to <c>true</c> [is SSIS designer installed].</param>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        /// <returns>If this package manager is ready to use.</returns>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not really justified, need to clean this up.")]
        public static bool IsSsisInstalled(SqlServerVersion sqlServerVersion, bool isCheckForClientTools, bool checkForDtsRuntimeWrap, bool isCheckForSsisDesigner, out bool isClientToolsInstalled, out bool isSpecifiedSsisInstalled, out bool isSsisDesignerInstalled)
        {
            // Setting all the out parameters to false - default state.
            isClientToolsInstalled = false;
            isSpecifiedSsisInstalled = false;
            isSsisDesignerInstalled = false;

            // Helpful assemblies
            const string PublicKey = ", Culture=neutral, PublicKeyToken=89845dcd8080cc91";

            // Any path that returns before reaching an out parameter leaves it at the false set
            // above, so callers can read all three outs after any return.
            switch (sqlServerVersion)
            {
                // 2005 and 2008 differ only in the version part of the strong names, and neither
                // has a file path fallback.
                case SqlServerVersion.Sql2005:
                    // Names are passed in the order CheckSsisAssemblies probes them: ManagedDTS,
                    // DTSRuntimeWrap, ScriptTask, the two designer assemblies, then Dts80 for
                    // client tools.
                    return CheckSsisAssemblies(
                        isCheckForClientTools, checkForDtsRuntimeWrap, isCheckForSsisDesigner,
                        ref isClientToolsInstalled,
                        ref isSpecifiedSsisInstalled,
                        ref isSsisDesignerInstalled,
                        "Microsoft.SQLServer.ManagedDTS, Version=9.0.242.0" + PublicKey,
                        "Microsoft.SQLServer.DTSRuntimeWrap, Version=9.0.242.0" + PublicKey,
                        "Microsoft.SqlServer.ScriptTask, Version=9.0.242.0" + PublicKey,
                        "Microsoft.DataTransformationServices.Controls, Version=9.0.242.0" + PublicKey,
                        "Microsoft.DataWarehouse, Version=9.0.242.0" + PublicKey,
                        "Microsoft.SQLServer.Dts80, Version=9.0.242.0" + PublicKey);
                case SqlServerVersion.Sql2008:
                    return CheckSsisAssemblies(
                        isCheckForClientTools, checkForDtsRuntimeWrap, isCheckForSsisDesigner,
                        ref isClientToolsInstalled,
                        ref isSpecifiedSsisInstalled,
                        ref isSsisDesignerInstalled,
                        "Microsoft.SQLServer.ManagedDTS, Version=10.0.0.0" + PublicKey,
                        "Microsoft.SQLServer.DTSRuntimeWrap, Version=10.0.0.0" + PublicKey,
                        "Microsoft.SqlServer.ScriptTask, Version=10.0.0.0" + PublicKey,
                        "Microsoft.DataTransformationServices.Controls, Version=10.0.0.0" + PublicKey,
                        "Microsoft.DataWarehouse, Version=10.0.0.0" + PublicKey,
                        "Microsoft.SQLServer.Dts80, Version=10.0.0.0" + PublicKey);
                case SqlServerVersion.Sql2012:
                    string sql2012InstallationDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);

                    // ManagedDTS is mandatory; without it the method returns false with every out
                    // parameter still false.
                    if (!CheckAssembly(sql2012InstallationDir, "Microsoft.SQLServer.ManagedDTS, Version=11.0.0.0" + PublicKey, @"Microsoft SQL Server\110\SDK\Assemblies\Microsoft.SQLServer.ManagedDTS.dll"))
                    {
                        return false;
                    }

                    // DTSRuntimeWrap is probed only when requested, and a miss fails the whole
                    // check before ScriptTask is looked at.
                    if (checkForDtsRuntimeWrap && !CheckAssembly(sql2012InstallationDir, "Microsoft.SQLServer.DTSRuntimeWrap, Version=11.0.0.0" + PublicKey, @"Microsoft SQL Server\110\SDK\Assemblies\Microsoft.SQLServer.DTSRuntimeWrap.dll"))
                    {
                        return false;
                    }

                    // ScriptTask alone decides isSpecifiedSsisInstalled and whether this branch
                    // can return true.
                    isSpecifiedSsisInstalled = CheckAssembly(sql2012InstallationDir, "Microsoft.SqlServer.ScriptTask, Version=11.0.0.0" + PublicKey, @"Microsoft SQL Server\110\DTS\Tasks\Microsoft.SQLServer.ScriptTask.dll");

                    if (!isSpecifiedSsisInstalled)
                    {
                        return false;
                    }

                    // The designer needs both assemblies: the Controls assembly is looked up by
                    // strong name only, while DataWarehouse also gets the ManagementStudio file
                    // fallback. A missing designer only clears the out flag and never makes the
                    // method return false.
                    if (isCheckForSsisDesigner)
                    {
                        isSsisDesignerInstalled = AssemblyHelper.DoesAssemblyExist("Microsoft.DataTransformationServices.Controls, Version=11.0.0.0" + PublicKey, false) &&
                                                  CheckAssembly(sql2012InstallationDir, "Microsoft.DataWarehouse, Version=11.0.0.0" + PublicKey, @"Microsoft SQL Server\110\Tools\Binn\ManagementStudio\Microsoft.DataWarehouse.DLL");
                    }

                    // In the 2012 and later branches isClientToolsInstalled stays false and
                    // isCheckForClientTools is not read.
                    return true;
                case SqlServerVersion.Sql2014:
                    string sql2014InstallationDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);

                    if (!CheckAssembly(sql2014InstallationDir, "Microsoft.SQLServer.ManagedDTS, Version=12.0.0.0" + PublicKey, @"Microsoft SQL Server\120\SDK\Assemblies\Microsoft.SQLServer.ManagedDTS.dll"))
                    {
                        return false;
                    }

                    if (checkForDtsRuntimeWrap && !CheckAssembly(sql2014InstallationDir, "Microsoft.SQLServer.DTSRuntimeWrap, Version=12.0.0.0" + PublicKey, @"Microsoft SQL Server\120\SDK\Assemblies\Microsoft.SQLServer.DTSRuntimeWrap.dll"))
                    {
                        return false;
                    }

                    isSpecifiedSsisInstalled = CheckAssembly(sql2014InstallationDir, "Microsoft.SqlServer.ScriptTask, Version=12.0.0.0" + PublicKey, @"Microsoft SQL Server\120\DTS\Tasks\Microsoft.SQLServer.ScriptTask.dll");

                    if (!isSpecifiedSsisInstalled)
                    {
                        return false;
                    }

                    if (isCheckForSsisDesigner)
                    {
                        isSsisDesignerInstalled = AssemblyHelper.DoesAssemblyExist("Microsoft.DataTransformationServices.Controls, Version=12.0.0.0" + PublicKey, false) &&
                                                  CheckAssembly(sql2014InstallationDir, "Microsoft.DataWarehouse, Version=12.0.0.0" + PublicKey, @"Microsoft SQL Server\120\Tools\Binn\ManagementStudio\Microsoft.DataWarehouse.DLL");
                    }

                    return true;
                case SqlServerVersion.Sql2016:
                    string sql2016InstallationDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);

                    if (!CheckAssembly(sql2016InstallationDir, "Microsoft.SQLServer.ManagedDTS, Version=13.0.0.0" + PublicKey, @"Microsoft SQL Server\130\SDK\Assemblies\Microsoft.SQLServer.ManagedDTS.dll"))
                    {
                        return false;
                    }

                    if (checkForDtsRuntimeWrap && !CheckAssembly(sql2016InstallationDir, "Microsoft.SQLServer.DTSRuntimeWrap, Version=13.0.0.0" + PublicKey, @"Microsoft SQL Server\130\SDK\Assemblies\Microsoft.SQLServer.DTSRuntimeWrap.dll"))
                    {
                        return false;
                    }

                    isSpecifiedSsisInstalled = CheckAssembly(sql2016InstallationDir, "Microsoft.SqlServer.ScriptTask, Version=13.0.0.0" + PublicKey, @"Microsoft SQL Server\130\DTS\Tasks\Microsoft.SQLServer.ScriptTask.dll");

                    if (!isSpecifiedSsisInstalled)
                    {
                        return false;
                    }

                    if (isCheckForSsisDesigner)
                    {
                        isSsisDesignerInstalled = AssemblyHelper.DoesAssemblyExist("Microsoft.DataTransformationServices.Controls, Version=13.0.0.0" + PublicKey, false) &&
                                                  CheckAssembly(sql2016InstallationDir, "Microsoft.DataWarehouse, Version=13.0.0.0" + PublicKey, @"Microsoft SQL Server\130\Tools\Binn\ManagementStudio\Microsoft.DataWarehouse.DLL");
                    }

                    return true;
                case SqlServerVersion.Sql2017:
                    string sql2017InstallationDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);

                    if (!CheckAssembly(sql2017InstallationDir, "Microsoft.SQLServer.ManagedDTS, Version=14.0.0.0" + PublicKey, @"Microsoft SQL Server\140\SDK\Assemblies\Microsoft.SQLServer.ManagedDTS.dll"))
                    {
                        return false;
                    }

                    if (checkForDtsRuntimeWrap && !CheckAssembly(sql2017InstallationDir, "Microsoft.SQLServer.DTSRuntimeWrap, Version=14.0.0.0" + PublicKey, @"Microsoft SQL Server\140\SDK\Assemblies\Microsoft.SQLServer.DTSRuntimeWrap.dll"))
                    {
                        return false;
                    }

                    isSpecifiedSsisInstalled = CheckAssembly(sql2017InstallationDir, "Microsoft.SqlServer.ScriptTask, Version=14.0.0.0" + PublicKey, @"Microsoft SQL Server\140\DTS\Tasks\Microsoft.SQLServer.ScriptTask.dll");

                    if (!isSpecifiedSsisInstalled)
                    {
                        return false;
                    }

                    if (isCheckForSsisDesigner)
                    {
                        isSsisDesignerInstalled = AssemblyHelper.DoesAssemblyExist("Microsoft.DataTransformationServices.Controls, Version=13.0.0.0" + PublicKey, false) &&
                                                  CheckAssembly(sql2017InstallationDir, "Microsoft.DataWarehouse, Version=13.0.0.0" + PublicKey, @"Microsoft SQL Server\130\Tools\Binn\ManagementStudio\Microsoft.DataWarehouse.DLL");
                    }

                    return true;
                default:
                    // Any enum value without a case, including integers cast to the enum, throws
                    // here; the out parameters are already false at this point.
                    throw new ArgumentOutOfRangeException("sqlServerVersion");
            }
        }

        /// <summary>
        /// Returns true as soon as the strong name in firstLocation resolves; otherwise joins
        /// secondLocation, a relative path, onto the base folder and probes that file. For example,
        /// a base of C:\Program Files (x86) with the 2012 ManagedDTS path probes C:\Program Files
        /// (x86)\Microsoft SQL Server\110\SDK\Assemblies\Microsoft.SQLServer.ManagedDTS.dll.
        /// </summary>
        private static bool CheckAssembly(string sql2012InstallationDir, string firstLocation, string secondLocation)
        {
            if (AssemblyHelper.DoesAssemblyExist(firstLocation, false))
            {
                return true;
            }
            
            // True is passed here, where the input is a file path, while every display-name lookup
            // in this file passes false.
            return AssemblyHelper.DoesAssemblyExist(Path.Combine(sql2012InstallationDir, secondLocation), true);
        }

        /// <summary>
        /// Strong-name-only form of the checks used for 2005 and 2008. The ref parameters carry the
        /// caller's out parameters, which IsSsisInstalled has already set to false, so any step not
        /// reached leaves its flag false.
        /// </summary>
        private static bool CheckSsisAssemblies(bool isCheckForClientTools, bool checkForDtsRuntimeWrap, bool isCheckForSsisDesigner, ref bool isClientToolsInstalled, ref bool isSpecifiedSsisInstalled, ref bool isSsisDesignerInstalled, string managedDtsAssembly, string runtimeWrapperAssembly, string scriptTaskAssembly, string dataTransformationServicesControlAssembly, string dataWarehouseAssembly, string dtsAssembly)
        {
            // ManagedDTS is mandatory and is checked first.
            if (!AssemblyHelper.DoesAssemblyExist(managedDtsAssembly, false))
            {
                return false;
            }

            // DTSRuntimeWrap is required only when the caller asks for it.
            if (checkForDtsRuntimeWrap && !AssemblyHelper.DoesAssemblyExist(runtimeWrapperAssembly, false))
            {
                return false;
            }

            // Set before the test below, so a caller sees false here even when this is the step
            // that fails.
            isSpecifiedSsisInstalled = AssemblyHelper.DoesAssemblyExist(scriptTaskAssembly, false);

            if (!isSpecifiedSsisInstalled)
            {
                return false;
            }

            // The designer result is only recorded; it never causes a false return.
            if (isCheckForSsisDesigner)
            {
                isSsisDesignerInstalled = AssemblyHelper.DoesAssemblyExist(dataTransformationServicesControlAssembly, false) &&
                                            AssemblyHelper.DoesAssemblyExist(dataWarehouseAssembly, false);
            }

            // Dts80 is probed on every path that gets this far, whether or not client tools are
            // required, so isClientToolsInstalled is meaningful even when the flag is false.
            isClientToolsInstalled = AssemblyHelper.DoesAssemblyExist(dtsAssembly, false);

            // Checked last. Example: ManagedDTS, DTSRuntimeWrap and ScriptTask are present, Dts80
            // is absent and isCheckForClientTools is true. The result is false with
            // isSpecifiedSsisInstalled true and isClientToolsInstalled false. With the flag false,
            // the same machine returns true.
            if (isCheckForClientTools && !isClientToolsInstalled)
            {
                return false;
            }

            return true;
            
        }
    }
}
