/*
 * Resolves and caches 32-pixel icons for control-flow tasks and data-flow components. GetTaskIcon
 * and GetComponentIcon each derive a lookup key and check their own case-insensitive cache. On a
 * miss they find a matching TaskInfo or PipelineComponentInfo and load its icon through
 * GetImageTupleFromDotnetFile, which pairs the extracted icon (Item1) with a flat variant taken
 * from the graph assembly (Item2). GetImageFromTuple prefers the flat image. Only non-null tuples
 * are cached, so failed lookups are retried on every call.
 */
namespace App
{
    using Microsoft.SqlServer.Dts;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Helper;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using PackageIconResources = GarbeNix.Common.Providers.Ssis2017.Properties.Images;

    [Localizable(false)]
    internal static class SsisIconCache
    {
        /// <summary>
        /// Loaded once in the static constructor and may be null, in which case no flat icons are
        /// produced.
        /// </summary>
        private static readonly Assembly SsisGraphAssembly;
        /// <summary>
        /// Keyed by task creation name, case-insensitively; either image in a tuple may be null.
        /// </summary>
        private static readonly Dictionary<string, Tuple<Image, Image>> TaskImageCache;
        /// <summary>
        /// Keyed by the UserComponentTypeName value or the ComponentClassID, case-insensitively.
        /// </summary>
        private static readonly Dictionary<string, Tuple<Image, Image>> ComponentImageCache;

        /// <summary>
        /// Maps a task ID to its CreationName, so GetTaskIcon can turn an ID-style key into the
        /// name used for caching and lookup.
        /// </summary>
        private static readonly Dictionary<string, string> CreationNameMappings;

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Cleaner.")]
        static SsisIconCache()
        {
            SsisGraphAssembly = GarbeNix.Common.Providers.Ssis2017.DependencyManager.RetrieveVisualStudioPrivateAssembly("Microsoft.SqlServer.IntegrationServices.Graph", new Version(11, 0));
            TaskImageCache = new Dictionary<string, Tuple<Image, Image>>(StringComparer.OrdinalIgnoreCase);
            ComponentImageCache = new Dictionary<string, Tuple<Image, Image>>(StringComparer.OrdinalIgnoreCase);
            CreationNameMappings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

            // Stock containers are seeded with bundled images, the same image in both slots, so
            // they never reach the TaskInfo lookup.
            TaskImageCache["STOCK:SEQUENCE"] = new Tuple<Image, Image>(
                PackageIconResources.sequencecontainertask, PackageIconResources.sequencecontainertask);
            TaskImageCache["STOCK:FOREACHLOOP"] = new Tuple<Image, Image>(
                PackageIconResources.foreachloopcontainertask, PackageIconResources.foreachloopcontainertask);
            TaskImageCache["STOCK:FORLOOP"] = new Tuple<Image, Image>(
                PackageIconResources.forloopcontainertask, PackageIconResources.forloopcontainertask);

            // Two fixed IDs are mapped first; an installed TaskInfo with the same ID overwrites
            // the entry in the loop below.
            CreationNameMappings["{C3BF9DC1-4715-4694-936F-D3CFDA9E42C5}"] = "DTS.Pipeline.1";
            CreationNameMappings["{5918251B-2970-45A4-AB5F-01C3C588FE5A}"] = "SSIS.Pipeline.3";

            // Creates its own Application to enumerate the installed tasks; this runs once, on
            // first use of the class.
            new Application().TaskInfos.OfType<TaskInfo>().Each(taskInfo =>
                CreationNameMappings[taskInfo.ID] = taskInfo.CreationName);
        }

        /// <summary>
        /// Returns the named property's value as a string, matching the name case-insensitively;
        /// returns null when the object is not a property provider, the property is absent or its
        /// value is null.
        /// </summary>
        private static string GetCustomPropertyValue(object dtsObject, string name)
        {
            if (dtsObject is IDTSPropertiesProvider)
            {
                var provider = (IDTSPropertiesProvider)dtsObject;
                if (provider.Properties.OfType<DtsProperty>().FirstOrDefault(x => string.Equals(
                    x.Name, name, StringComparison.OrdinalIgnoreCase)) is DtsProperty property)
                {
                    var value = property.GetValue(provider);
                    if (value != null)
                        return value.ToString();
                }
            }

            return null;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
        public static Image GetComponentIcon(IDTSComponentMetaData100 component, Application application)
        {
            string key;
            // Any exception while reading the custom properties falls back to ComponentClassID as
            // the key.
            try
            {
                // Prefers the UserComponentTypeName value when present and non-null; the name
                // match here is case-sensitive, unlike the other lookups in the class.
                if (component.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(
                    x => x.Name == "UserComponentTypeName") is IDTSCustomProperty100 property)
                {
                    var value = property.Value;
                    key = value != null ? value.ToString() : component.ComponentClassID;
                }
                else key = component.ComponentClassID;
            }
            catch { key = component.ComponentClassID; }

            // A cached tuple is returned without touching the installed component list.
            if (ComponentImageCache.TryGetValue(key, out Tuple<Image, Image> tuple))
                return GetImageFromTuple(tuple);

            PipelineComponentInfo info;
            try
            {
                // Picks the first installed component whose ID starts with or equals the key, or
                // whose CreationName equals it, all case-insensitively.
                info = application.PipelineComponentInfos.OfType<PipelineComponentInfo>().FirstOrDefault(
                    tinfo =>
                        tinfo.ID.StartsWith(key, StringComparison.OrdinalIgnoreCase) ||
                        string.Equals(tinfo.ID, key, StringComparison.OrdinalIgnoreCase) ||
                        string.Equals(tinfo.CreationName, key, StringComparison.OrdinalIgnoreCase));
            }
            catch (Exception) { info = null; }

            // With no matching component the result is null, not the unknown-component image.
            if (info == null)
                return null;

            // An ID starting with '{' means IconFile is a file and IconResource a numeric icon
            // index; otherwise the ID is a type name whose assembly holds IconResource as a
            // manifest resource.
            tuple = info.ID[0] == '{' ? GetImageTupleFromDotnetFile(info.IconFile, info.IconResource, true) :
                GetImageTupleFromDotnetFile(info.ID, info.IconResource, false);

            // Failed loads are not cached, so the next call tries again.
            if (tuple != null)
                ComponentImageCache[key] = tuple;

            return GetImageFromTuple(tuple);
        }

        /// <summary>
        /// Prefers the flat image (Item2) and then the extracted one (Item1); a null tuple or two
        /// null images fall back to the bundled unknown-component image.
        /// </summary>
        private static Image GetImageFromTuple(Tuple<Image, Image> tuple)
        {
            Image image = null;
            if (tuple != null)
                image = tuple.Item2 ?? tuple.Item1;

            return image ?? PackageIconResources.SSISUnknownComponent;
        }
        
        public static Image GetTaskIcon(object taskHost, Application application)
        {
            // Missing inputs yield null rather than the unknown-component image.
            if (application == null || taskHost == null)
                return null;

            // A task without a CreationName property value gets no icon.
            string key = GetCustomPropertyValue(taskHost, "CreationName");
            if (string.IsNullOrEmpty(key))
                return null;

            // An ID key becomes that task's CreationName, so both forms share one cache entry.
            if (CreationNameMappings.ContainsKey(key))
                key = CreationNameMappings[key];

            if (TaskImageCache.TryGetValue(key, out Tuple<Image, Image> tuple))
                return GetImageFromTuple(tuple);

            // Searches the installed tasks by CreationName or ID, case-insensitively.
            var info = application.TaskInfos.OfType<TaskInfo>().FirstOrDefault(
                x => string.Equals(x.CreationName, key, StringComparison.OrdinalIgnoreCase) ||
                    string.Equals(x.ID, key, StringComparison.OrdinalIgnoreCase));

            if (info == null)
            {
                // An unknown task whose key contains ExecuteSQLTask, in any case, still gets the
                // bundled image, cached under its key.
                if (key.IndexOf("ExecuteSQLTask", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    tuple = new Tuple<Image, Image>(PackageIconResources.executesqltask, PackageIconResources.executesqltask);
                    TaskImageCache[key] = tuple;
                    return GetImageFromTuple(tuple);
                }

                return null;
            }

            tuple = info.ID[0] == '{' ? GetImageTupleFromDotnetFile(info.IconFile, info.IconResource, true) :
                GetImageTupleFromDotnetFile(info.ID, info.IconResource, false);

            if (tuple != null)
                TaskImageCache[key] = tuple;

            return GetImageFromTuple(tuple);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned in other scope.")]
        private static Tuple<Image, Image> GetImageTupleFromDotnetFile(string sourceFilename, string resourceName, bool isIconFilename)
        {
            Image icon32Normal = null;
            if (SsisGraphAssembly != null)
            {
                var iconName = Path.ChangeExtension(resourceName, "Flat.ico");
                icon32Normal = GetTaskIcon32(SsisGraphAssembly, iconName);
            }
            
            var bitmap = GetIconForTaskHostType(sourceFilename, resourceName, isIconFilename);
            if (bitmap == null)
                return null;

            if (bitmap.PixelFormat == PixelFormat.Format32bppArgb)
                return new Tuple<Image, Image>(bitmap, icon32Normal);

            var transparentBitmap = new Bitmap(32, 32, PixelFormat.Format24bppRgb);
            using (var graphics = Graphics.FromImage(transparentBitmap))
            {
                graphics.Clear(Color.Magenta);
                graphics.DrawImage(bitmap, 0, 0);
            }

            transparentBitmap.MakeTransparent(Color.Magenta);
            return new Tuple<Image, Image>(bitmap, icon32Normal);
        }

        /// <summary>
        /// Returns the source icon at 32x32: an icon of exactly that size is returned as is, and
        /// any other size, e.g. 16x16, is scaled by ImageHelper.ScaleTo.
        /// </summary>
        private static Image GetIconForTaskHostType(string sourceFilename, string resourceName, bool isIconFilename)
        {
            var icon = GetIconFromSource(sourceFilename, resourceName, isIconFilename);
            if (icon == null)
                return null;

            return icon.Width == 32 && icon.Height == 32 ? icon : ImageHelper.ScaleTo(icon, new Size(32, 32));
        }

        /// <summary>
        /// An empty source name yields null. With isIconFilename, resourceName must parse as an
        /// integer icon index or the result is null; otherwise sourceFilename is used as a type
        /// name and resourceName as a manifest resource name.
        /// </summary>
        private static Bitmap GetIconFromSource(string sourceFilename, string resourceName, bool isIconFilename)
        {
            if (string.IsNullOrEmpty(sourceFilename))
                return null;

            if (isIconFilename)
            {
                if (int.TryParse(resourceName, out int iconIndex))
                    return GetIconFromDotnetDll(sourceFilename, iconIndex);
            }
            else return GetTaskIcon32(sourceFilename, resourceName);

            return null;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
        private static Bitmap GetIconFromDotnetDll(string sourceFilename, int iconIndex)
        {
            // ExtractIconEx fills one large and one small handle for the given index; the finally
            // block destroys every non-zero handle on all paths, including after a successful
            // conversion or an exception.
            var iconHandle = new[] { IntPtr.Zero };
            var largeIcons = new[] { IntPtr.Zero };

            try
            {
                if (ShellNativeMethods.ExtractIconEx(sourceFilename, iconIndex, largeIcons, iconHandle, 1) > 0 && largeIcons[0] != IntPtr.Zero)
                    return Bitmap.FromHicon(largeIcons[0]);

                return null;
            }
            catch { return null; }
            finally
            {
                largeIcons.Where(x => x != IntPtr.Zero).Each(
                    x => ShellNativeMethods.DestroyIcon(x));

                iconHandle.Where(x => x != IntPtr.Zero).Each(
                    x => ShellNativeMethods.DestroyIcon(x));
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
        private static Bitmap GetTaskIcon32(string assemblyName, string fileName)
        {
            var assemblyType = Type.GetType(assemblyName);
            if (assemblyType == null)
                return null;

            try
            {
                Stream stream = assemblyType.Assembly.GetManifestResourceStream(fileName);
                return stream == null ? null : new Icon(stream, 32, 32).ToBitmap();
            }
            catch { return null; }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Is called in other versions.")]
        private static Bitmap GetTaskIcon32(Assembly assembly, string fileName)
        {
            if (assembly == null)
                return null;

            try
            {
                var stream = assembly.GetManifestResourceStream(fileName);
                return stream == null ? null : new Icon(stream, 32, 32).ToBitmap();
            }
            catch { return null; }
        }
    }
}
