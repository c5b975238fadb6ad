/*
 * GUID strings for the package and the command set, plus Guid values parsed once during type
 * initialization. Both Guid fields are parsed from GuidGarbeNixCmdSetString, so they hold equal
 * values.
 */
using System;

namespace GarbeNix.Common.MasterVsExtension
{
    internal static class Guids
    {
        public const string GuidMasterVsExtensionPkgString = "a7dca9ad-b17f-4493-a947-fbb7b4722bf1";
        public const string GuidGarbeNixCmdSetString = "690b0414-1a48-40b2-853a-307a42c28450";

        // ReSharper disable once InconsistentNaming
        public static readonly Guid GuidMasterVsExtensionCmdSet = new Guid(GuidGarbeNixCmdSetString);

        // ReSharper disable once InconsistentNaming
        public static readonly Guid GuidGarbeNixCmdSet = new Guid(GuidGarbeNixCmdSetString);
    };
}
