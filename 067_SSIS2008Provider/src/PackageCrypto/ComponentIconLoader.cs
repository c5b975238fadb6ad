using System;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;

namespace PackageCrypto
{
    /// <summary>
    /// Finds the 32x32 icon of a task or pipeline component from the icon file that the SSIS runtime
    /// registers for it; an item with no registered or readable icon file gets none.
    /// </summary>
    internal static class ComponentIconLoader
    {
        public static Image GetComponentIcon(IDTSComponentMetaData100 component, Application application)
        {
            if (component == null || application == null)
                return null;

            var info = application.PipelineComponentInfos.OfType<PipelineComponentInfo>()
                .FirstOrDefault(x => IsMatch(x.ID, component.ComponentClassID) || IsMatch(x.CreationName, component.ComponentClassID));
            return LoadIcon(info?.IconFile);
        }

        public static Image ExtractIcon(object task, Application application)
        {
            var taskHost = task as TaskHost;
            if (taskHost == null || application == null)
                return null;

            var info = application.TaskInfos.OfType<TaskInfo>()
                .FirstOrDefault(x => IsMatch(x.CreationName, taskHost.CreationName) || IsMatch(x.ID, taskHost.CreationName));
            return LoadIcon(info?.IconFile);
        }

        private static bool IsMatch(string registered, string name)
        {
            return !string.IsNullOrEmpty(registered) && string.Equals(registered, name, StringComparison.OrdinalIgnoreCase);
        }

        private static Image LoadIcon(string iconFile)
        {
            if (string.IsNullOrEmpty(iconFile) || !File.Exists(iconFile))
                return null;

            try
            {
                using (var icon = new Icon(iconFile, 32, 32))
                {
                    return icon.ToBitmap();
                }
            }
            catch (ArgumentException)
            {
                // not an icon file
                return null;
            }
        }
    }
}
