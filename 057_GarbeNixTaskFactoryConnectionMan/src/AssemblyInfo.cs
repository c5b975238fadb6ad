using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

[assembly: AssemblyTitle("GarbeNix.TaskFactory.ConnectionManagers110.UI")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("GarbeNix")]
[assembly: AssemblyProduct("GarbeNix.TaskFactory.ConnectionManagers110.UI")]
[assembly: AssemblyCopyright("Copyright ©  2012")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]
[assembly: ComVisible(false)]
[assembly: CLSCompliant(true)]
[assembly: Guid("2888fb6e-86cd-40f8-9815-1d654bc2c0d7")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
[assembly: AllowPartiallyTrustedCallers]
[module: SuppressMessage("Microsoft.Design", "CA1020:AvoidNamespacesWithFewTypes", Scope="namespace", Target="GarbeNix.TaskFactory.ConnectionManagers.UI.ViewModels")]
[module: SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId="string", Scope="member", Target="GarbeNix.TaskFactory.ConnectionManagers.UI.ViewModels.RestConnectionManagerEditorViewModel.#GetWebApiFilePath(System.String)")]
[module: SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId="string", Scope="member", Target="GarbeNix.TaskFactory.ConnectionManagers.UI.ViewModels.RestConnectionManagerEditorViewModel.#ChooseWebApiConfigFile(System.String)")]
