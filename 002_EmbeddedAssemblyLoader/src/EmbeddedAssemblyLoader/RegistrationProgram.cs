using System;
using System.Linq;

namespace EmbeddedAssemblyLoader
{
    internal class RegistrationProgram
    {
        private static void Main(string[] args)
        {
            if (args == null || !args.Any())
            {
                return;
            }

            // If the first argument contains ".exe" it is taken as the program path and skipped,
            // so positional parsing starts one slot later.
            int currentArgIndex = -1;
            if (!string.IsNullOrWhiteSpace(args[0]) && args[0].IndexOf(".exe", StringComparison.OrdinalIgnoreCase) > -1)
            {
                currentArgIndex++;
            }

            // Thirteen positional arguments are required after the optional path; fewer throw an
            // index error, and a malformed GUID or boolean throws when parsed.
            string visualStudioVersion = args[++currentArgIndex];
            string toolName = args[++currentArgIndex];
            Guid customToolClassId = Guid.Parse(args[++currentArgIndex]);
            string assemblyFullName = args[++currentArgIndex];
            string toolClassName = args[++currentArgIndex];
            string assemblyCodeBase = args[++currentArgIndex];
            string inProcessServer = args[++currentArgIndex];
            string threadingModel = args[++currentArgIndex];
            string customToolDescription = args[++currentArgIndex];
            // A blank value means true for design-time source and C# compatibility, but false for
            // Visual Basic compatibility.
            bool isGenerateDesignTimeSource = string.IsNullOrWhiteSpace(args[++currentArgIndex]) || (bool.Parse(args[currentArgIndex].ToUpperInvariant()));
            bool isCSharpProjectCompatible = string.IsNullOrWhiteSpace(args[++currentArgIndex]) || (bool.Parse(args[currentArgIndex].ToUpperInvariant()));
            bool isVisualBasicProjectCompatible = !string.IsNullOrWhiteSpace(args[++currentArgIndex]) && (bool.Parse(args[currentArgIndex].ToUpperInvariant()));
            string fileExtension = args[++currentArgIndex];

            GarbeNix.LegiTest.LegiTestToolRegistration.CustomToolRegistryHelper.RegisterCustomTool(
                visualStudioVersion,
                toolName,
                customToolClassId,
                assemblyFullName,
                toolClassName,
                assemblyCodeBase,
                inProcessServer,
                threadingModel,
                customToolDescription,
                isGenerateDesignTimeSource,
                isCSharpProjectCompatible,
                isVisualBasicProjectCompatible,
                fileExtension);
        }
    }
}
