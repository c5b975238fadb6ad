/*
 * Visual Studio package whose attributes register it under the package GUID from Guids and declare
 * its menu resource.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell;

namespace GarbeNix.Common.MasterVsExtension
{
    [ExcludeFromCodeCoverage]
    [PackageRegistration(UseManagedResourcesOnly = true)]
    [InstalledProductRegistration("#110", "#112", "1.0", IconResourceID = 400)]
    [ProvideMenuResource("Menus.ctmenu", 1)]
    [ProvideBindingPath]
    [Guid(Guids.GuidMasterVsExtensionPkgString)]
    public sealed class MasterVsExtensionPackage : Package
    {
        public MasterVsExtensionPackage()
        { }

        protected override void Initialize()
        {
            base.Initialize();
            // Runs after base.Initialize and passes this package so that the command can get the
            // menu command service through it.
            GarbeNixDotComCommand.Initialize(this);
        }
    }
}
