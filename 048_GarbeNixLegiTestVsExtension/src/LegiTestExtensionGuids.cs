/*
 * Keeps each of the extension's GUIDs twice: as string constants, usable where a compile-time
 * constant is required such as attribute arguments, and as Guid values parsed from those strings.
 */
using System;

namespace GarbeNix.LegiTest.VsExtension
{
    internal static class LegiTestExtensionGuids
    {
        public const string PackageString = "e69b5acc-2e09-49f1-b4e1-b5afd7289037";
        public const string PackageCommandsString = "08adb154-5884-4c3e-95de-c39f8425e729";
        public const string EditorFactoryString = "3eb83a0a-1f5d-439e-8468-b45ba5cf91b6";
        public const string TestGeneratorString = "e8fb183b-2be8-4b06-8144-289a27bf1843";
        public const string MenuCommandsString = "47bba5ac-1fd9-45ef-8ece-baf26a834f9c";

        public static readonly Guid Package = new Guid(PackageString);
        public static readonly Guid PackageCommands = new Guid(PackageCommandsString);
        /// <summary>
        /// Equals the Guid attribute on the EditorFactory class, and CreateEditorInstance hands it
        /// back as the command UI GUID.
        /// </summary>
        public static readonly Guid EditorFactory = new Guid(EditorFactoryString);
        public static readonly Guid TestGenerator = new Guid(TestGeneratorString);
        public static readonly Guid MenuCommands = new Guid(MenuCommandsString);
    }
}
