#define CODE_ANALYSIS

using System;
using System.Globalization;
using Microsoft.Win32;

namespace GarbeNix.LegiTest.LegiTestToolRegistration
{
    public static class CustomToolRegistryHelper
    {
        public static void RegisterCustomTool(
            string visualStudioVersion,
            string toolName,
            Guid customToolClassId,
            string assemblyFullName,
            string toolClassName,
            string assemblyCodeBase,
            string inProcessServer,
            string threadingModel,
            string customToolDescription,
            bool isGenerateDesignTimeSource,
            bool isCSharpProjectCompatible,
            bool isVisualBasicProjectCompatible,
            string fileExtension)
        {
            // With neither project type selected there is nothing to register, so the registry is
            // left untouched.
            if (!isCSharpProjectCompatible && !isVisualBasicProjectCompatible)
            {
                return;
            }

            // Each level down to the version's _Config key and its CLSID and Generators subkeys is
            // only opened, never created; if any is missing the method returns quietly, leaving
            // whatever was written before that point.
            RegistryKey softwareKey = Registry.CurrentUser.OpenSubKey("Software", true);
            if (softwareKey == null)
            {
                return;
            }

            RegistryKey microsoftKey = softwareKey.OpenSubKey("Microsoft", true);
            if (microsoftKey == null)
            {
                return;
            }

            RegistryKey visualStudioKey = microsoftKey.OpenSubKey("VisualStudio", true);
            if (visualStudioKey == null)
            {
                return;
            }

            // The version string is used as given, so "14.0" selects the key "14.0_Config" under
            // the current user's VisualStudio key.
            RegistryKey versionKey = visualStudioKey.OpenSubKey(string.Format(CultureInfo.InvariantCulture, "{0}_Config", visualStudioVersion), true);
            if (versionKey == null)
            {
                return;
            }

            RegistryKey clsidKey = versionKey.OpenSubKey("CLSID", true);
            if (clsidKey == null)
            {
                return;
            }

            // The "B" format gives braces and hyphens, and upper-casing yields e.g.
            // "{0A1B2C3D-...}", matching how the class id is written into each generator entry.
            string toolClassIdStr = customToolClassId.ToString("B").ToUpperInvariant();
            RegistryKey toolClassIdKey = clsidKey.CreateSubKey(toolClassIdStr);
            if (toolClassIdKey == null)
            {
                return;
            }

            // The default value and "Class" both hold the tool class name.
            toolClassIdKey.SetValue(string.Empty, toolClassName);
            toolClassIdKey.SetValue("Assembly", assemblyFullName, RegistryValueKind.String);
            toolClassIdKey.SetValue("Class", toolClassName, RegistryValueKind.String);
            toolClassIdKey.SetValue("CodeBase", assemblyCodeBase, RegistryValueKind.String);
            toolClassIdKey.SetValue("InprocServer32", inProcessServer, RegistryValueKind.String);
            toolClassIdKey.SetValue("ThreadingModel", threadingModel, RegistryValueKind.String);

            // The COM class entry is written before this check, so a missing Generators key still
            // leaves the CLSID entry in place.
            RegistryKey generatorsKey = versionKey.OpenSubKey("Generators", true);
            if (generatorsKey == null)
            {
                return;
            }

            if (isCSharpProjectCompatible)
            {
                // Same project-type GUID string as the key under Generators for C# projects.
                SetProjectSpecificRegistry(
                    visualStudioVersion,
                    "{FAE04EC1-301F-11D3-BF4B-00C04F79EFBC}",
                    toolName,
                    customToolClassId,
                    customToolDescription,
                    isGenerateDesignTimeSource,
                    fileExtension,
                    generatorsKey);
            }

            if (isVisualBasicProjectCompatible)
            {
                // Same project-type GUID string as the key under Generators for Visual Basic
                // projects.
                SetProjectSpecificRegistry(
                    visualStudioVersion,
                    "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}",
                    toolName,
                    customToolClassId,
                    customToolDescription,
                    isGenerateDesignTimeSource,
                    fileExtension,
                    generatorsKey);
            }
        }

        /// <summary>
        /// Adds the tool under one project type's generator key, and optionally maps a file
        /// extension to the tool for that project type.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "visualStudioVersion", Justification = "Used in Debug.")]
        private static void SetProjectSpecificRegistry(
            string visualStudioVersion,
            string projectClassId,
            string toolName,
            Guid customToolClassId,
            string customToolDescription,
            bool isGenerateDesignTimeSource,
            string fileExtension,
            RegistryKey generatorsKey)
        {
            RegistryKey projectKey = generatorsKey.OpenSubKey(projectClassId, true);
            if (projectKey == null)
            {
                return;
            }

            RegistryKey toolKey = projectKey.CreateSubKey(toolName);
            if (toolKey == null)
            {
                return;
            }

            toolKey.SetValue(string.Empty, customToolDescription);
            toolKey.SetValue("CLSID", customToolClassId.ToString("B").ToUpperInvariant(), RegistryValueKind.String);
            // Stored as a DWORD 1 or 0 rather than a string.
            toolKey.SetValue("GeneratesDesignTimeSource", isGenerateDesignTimeSource ? 1 : 0, RegistryValueKind.DWord);

            // Null, empty or whitespace-only extensions skip the mapping entirely.
            if (!string.IsNullOrWhiteSpace(fileExtension))
            {
                // The extension is trimmed, lower-cased and given a leading dot, so " TT" and
                // ".tt" both become ".tt".
                fileExtension = fileExtension.Trim().ToLower(CultureInfo.CurrentCulture);
                if (!fileExtension.StartsWith(".", StringComparison.OrdinalIgnoreCase))
                {
                    fileExtension = "." + fileExtension;
                }

                RegistryKey extensionKey = projectKey.CreateSubKey(fileExtension);
                if (extensionKey == null)
                {
                    return;
                }

                // The extension key's default value names the tool, not its class id.
                extensionKey.SetValue(string.Empty, toolName);
            }
        }
    }
}
