#pragma warning disable 0219
namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;
    using System.Reflection;

    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;

    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Helper;

    using Properties;

    /// <summary>
    /// Helper for grabbing images, captions and icons from SSIS resources
    /// </summary>
    [Localizable(false)]
    internal static class SsisImageExtractor
    {
        /// <summary>
        /// The SSIS 2014 designer icon assembly, should only be used if it is available
        /// </summary>
        private static readonly Assembly Ssis2014IconAssembly;
        
        /// <summary>
        /// Dictionary of Task Name -> Images
        /// </summary>
        private static readonly Dictionary<string, Tuple<Image, Image>> TaskImageCache;

        /// <summary>
        /// Dictionary of ComponentName -> Images
        /// </summary>
        private static readonly Dictionary<string, Tuple<Image, Image>> ComponentImageCache;

        /// <summary>
        /// Dictionary of 2014 CreationNames -> old names that could exist in the internal SSIS extensions
        /// </summary>
        private static readonly Dictionary<string, string> CreationNameMappings;

        /// <summary>
        /// Initializes static members of the SsisImageExtractor class
        /// </summary>
        static SsisImageExtractor()
        {
            // This may be null when the designer assembly is not installed;
            // ExtractBitmapForToolbox then skips the flat icons and uses only the base icon.
            Ssis2014IconAssembly = DependencyManager.RetrieveVisualStudioPrivateAssembly("Microsoft.SqlServer.IntegrationServices.Graph", new Version(11, 0));
            // All caches ignore case because creation names and class ids are compared
            // case-insensitively everywhere else in this class.
            TaskImageCache = new Dictionary<string, Tuple<Image, Image>>(StringComparer.OrdinalIgnoreCase);
            ComponentImageCache = new Dictionary<string, Tuple<Image, Image>>(StringComparer.OrdinalIgnoreCase);
            CreationNameMappings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

            // Stock containers have no TaskInfo entry to look up, so their icons are seeded from
            // local resources.
            TaskImageCache["STOCK:SEQUENCE"] = new Tuple<Image, Image>(Images.sequencecontainertask, Images.sequencecontainertask);
            TaskImageCache["STOCK:FOREACHLOOP"] = new Tuple<Image, Image>(Images.foreachloopcontainertask, Images.foreachloopcontainertask);
            TaskImageCache["STOCK:FORLOOP"] = new Tuple<Image, Image>(Images.forloopcontainertask, Images.forloopcontainertask);
            
            // Maps a GUID creation name onto the pipeline name the task lookup expects; later
            // TaskInfo entries with the same ID overwrite it.
            CreationNameMappings["{C3BF9DC1-4715-4694-936F-D3CFDA9E42C5}"] = "DTS.Pipeline.1";

            CreationNameMappings["{5918251B-2970-45A4-AB5F-01C3C588FE5A}"] = "SSIS.Pipeline.3";

            // Map all of the CreationNames dictionary
            PackageLoader.ApplicationInstance.TaskInfos.OfType<TaskInfo>().Each(taskInfo => CreationNameMappings[taskInfo.ID] = taskInfo.CreationName);
        }

        /// <summary>
        /// Try to grab a property from a SSIS item. Otherwise we will return nothing.
        /// </summary>
        /// <param name="anyoObject">An item to get a property of</param>
        /// <param name="propName">The property name being retrieved</param>
        /// <returns>A value from SSIS or nothing.</returns>
        private static string GetProperty(object anyoObject, string propName)
        {
            // Only items exposing DtsProperties can be queried; anything else yields null, as do a
            // missing property and a null value.
            IDTSPropertiesProvider provider = anyoObject as IDTSPropertiesProvider;
            if (provider != null)
            {
                IDTSPropertiesProvider owner = provider;
                DtsProperty prop = owner.Properties.OfType<DtsProperty>().FirstOrDefault(x => string.Equals(x.Name, propName, StringComparison.OrdinalIgnoreCase));
                if (prop != null)
                {
                    object val = prop.GetValue(owner);
                    if (val != null)
                    {
                        return val.ToString();
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Get the component icon for a particular component. This should only be used for SSIS native components because they are all stored in a resource name for their type.
        /// </summary>
        /// <param name="component">The component to look up the image for</param>
        /// <param name="application">The app to look up in the SSIS.Runtime.Application</param>
        /// <returns>An image, if one exists</returns>
        public static Image GetComponentIcon32X32(IDTSComponentMetaData100 component, global::Microsoft.SqlServer.Dts.Runtime.Application application)
        {
            string classId;
            try
            {
                // A UserComponentTypeName custom property, when present, is preferred over
                // ComponentClassID as the lookup and cache key.
                IDTSCustomProperty100 property = component.CustomPropertyCollection.OfType<IDTSCustomProperty100>().FirstOrDefault(x => x.Name == "UserComponentTypeName");
                object oValue = property != null ? property.Value : null;
                classId = oValue != null ? oValue.ToString() : component.ComponentClassID;
            }
            catch
            {
                // Reading custom properties can throw from the COM wrapper; in that case the plain
                // class id is used.
                classId = component.ComponentClassID;
            }

            Tuple<Image, Image> image;
            // Only successful lookups are cached, so a component with no icon is looked up again
            // every time.
            if (ComponentImageCache.TryGetValue(classId, out image))
            {
                return SelectCorrectImageForVersion(image);
            }

            PipelineComponentInfo pinfo;
            try
            {
                // Prefix match allows a class id that is a truncated form of the full info ID to
                // match.
                pinfo = application.PipelineComponentInfos.OfType<PipelineComponentInfo>().FirstOrDefault(tinfo => tinfo.ID.StartsWith(classId, StringComparison.OrdinalIgnoreCase) || string.Equals(tinfo.ID, classId, StringComparison.OrdinalIgnoreCase) || string.Equals(tinfo.CreationName, classId, StringComparison.OrdinalIgnoreCase));
            }
            catch (Exception)
            {
                pinfo = null;
            }

            if (pinfo == null)
            {
                return null;
            }

            // An ID starting with a brace marks a native component, whose icon sits in IconFile
            // under a numeric resource id; otherwise ID is a type name holding a managed resource.
            if (pinfo.ID[0] == '{')
            {
                image = ExtractBitmapForToolbox(pinfo.IconFile, pinfo.IconResource, true);
            }
            else
            {
                image = ExtractBitmapForToolbox(pinfo.ID, pinfo.IconResource, false);
            }   

            if (image != null)
            {
                ComponentImageCache[classId] = image;
            }
            
            return SelectCorrectImageForVersion(image);
        }

        /// <summary>
        /// Select the correct image for the 2014 designer, defaulting to older images if there are no 2014 images for the task/component
        /// </summary>
        /// <param name="image">The set of images</param>
        /// <returns>An image appropriate for the UI</returns>
        private static Image SelectCorrectImageForVersion(Tuple<Image, Image> image)
        {
            Image result = null;
            if (image != null)
            {
                // Item2 is the flat designer icon and Item1 the base icon; the flat one wins when
                // present.
                result = image.Item2 ?? image.Item1;
            }

            // Never returns null, so the unknown-component image appears even when no icon could
            // be extracted.
            return result ?? Images.SSISUnknownComponent;
        }

        /// <summary>
        /// Get the image for the image in the toolbox
        /// </summary>
        /// <param name="task">The task to get the icon for</param>
        /// <param name="application">The app to look up in the SSIS.Runtime.Application</param>
        /// <returns>A bitmap for the icon, or nothing if none exists</returns>
        public static Image GetTaskIcon32X32(object task, Application application)
        {
            if (application == null || task == null)
            {
                return null;
            }

            string creationName = GetProperty(task, "CreationName");
            if (string.IsNullOrEmpty(creationName))
            {
                return null;
            }

            // Translates GUID creation names to the names that TaskInfos and the cache use before
            // either lookup.
            if (CreationNameMappings.ContainsKey(creationName))
            {
                creationName = CreationNameMappings[creationName];
            }

            Tuple<Image, Image> image;
            if (TaskImageCache.TryGetValue(creationName, out image))
            {
                return SelectCorrectImageForVersion(image);
            }

            TaskInfo thisTask = application.TaskInfos.OfType<TaskInfo>().FirstOrDefault(x =>
                string.Equals(x.CreationName, creationName, StringComparison.OrdinalIgnoreCase) ||
                string.Equals(x.ID, creationName, StringComparison.OrdinalIgnoreCase)
                );

            if (thisTask == null)
            {
                // Fallback for an Execute SQL task missing from TaskInfos; it is cached under the
                // unmapped name so the next lookup stops here.
                if (creationName.IndexOf("ExecuteSQLTask", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    image = new Tuple<Image, Image>(Images.executesqltask, Images.executesqltask);
                    TaskImageCache[creationName] = image;
                    return SelectCorrectImageForVersion(image);
                }

                // Unlike components, an unknown task gives null rather than the unknown-component
                // image.
                return null;
            }

            if (thisTask.ID[0] == '{')
            {
                image = ExtractBitmapForToolbox(thisTask.IconFile, thisTask.IconResource, true);
            }
            else
            {
                image = ExtractBitmapForToolbox(thisTask.ID, thisTask.IconResource, false);
            }

            if (image != null)
            {
                TaskImageCache[creationName] = image;
            }

            return SelectCorrectImageForVersion(image);
        }

        /// <summary>
        /// Extract a bitmap for the toolbox (32x32)
        /// </summary>
        /// <param name="fileName">The file to extract from</param>
        /// <param name="iconResource">The icon to extract from SSIS</param>
        /// <param name="isNative">Whether this is a native SSIS task or not. If not then we should act as if it is a manage resource</param>
        /// <returns>A bitmap that is the icon specified</returns>
        private static Tuple<Image, Image> ExtractBitmapForToolbox(string fileName, string iconResource, bool isNative)
        {
            Image details = null;

            if (Ssis2014IconAssembly != null)
            {
                // Example: "task.ico" becomes "task.Flat.ico", the flat resource name looked up in
                // the designer assembly.
                string iconResourceFilename = Path.ChangeExtension(iconResource, "Flat.ico");
                details = ExtractManagedBitmap(Ssis2014IconAssembly, iconResourceFilename);
            }

            Image baseIcon = Extract32X32(fileName, iconResource, isNative);
            if (baseIcon == null)
            {
                // With no base icon the flat icon is dropped as well, even if it was found.
                return null;
            }

            // Icons that already carry alpha are returned as they are.
            if (baseIcon.PixelFormat == PixelFormat.Format32bppArgb)
            {
                return new Tuple<Image, Image>(baseIcon, details);
            }

            Bitmap result = new Bitmap(32, 32, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(result))
            {
                g.Clear(Color.Magenta);
                g.DrawImage(baseIcon, 0, 0);
            }

            result.MakeTransparent(Color.Magenta);
            // The returned tuple holds baseIcon, not the magenta-keyed result built above.
            return new Tuple<Image, Image>(baseIcon, details);
        }

        /// <summary>
        /// Extracts an bitmap from a file and resizes it to be 32x32
        /// </summary>
        /// <param name="fileName">The name of the file to extract from</param>
        /// <param name="iconResource">The name/id of the bitmap to extract</param>
        /// <param name="isNative">Whether or not the resource name will be a handle name or resource id</param>
        /// <returns>A 32x32 image</returns>
        private static Image Extract32X32(string fileName, string iconResource, bool isNative)
        {
            Bitmap result = ExtractBitmap(fileName, iconResource, isNative);

            if (result == null)
            {
                return null;
            }
            
            // Already-sized images are returned unscaled; any other size is scaled to 32x32.
            if (result.Width == 32 && result.Height == 32)
            {
                return result;
            }

            return result.ScaleTo(new Size(32, 32));
        }

        /// <summary>
        /// Chooses the correct extraction method for extracting the image. Then extracts it returning null if none found
        /// </summary>
        /// <param name="fileName">The file to open</param>
        /// <param name="iconResource">The resource id for the icon</param>
        /// <param name="isNative">Whether or not the resource is native</param>
        /// <returns>A bitmap or null</returns>
        private static Bitmap ExtractBitmap(string fileName, string iconResource, bool isNative)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                return null;
            }

            if (isNative)
            {
                int resId;
                // Native resources need a numeric id; a non-numeric name gives null.
                if (int.TryParse(iconResource, out resId))
                {
                    return ExtractNativeBitmap(fileName, resId);
                }
            }
            else
            {
                return ExtractManagedBitmap(fileName, iconResource);
            }

            return null;
        }

        /// <summary>
        /// Extract a native icon from a file
        /// </summary>
        /// <param name="file">The file to open</param>
        /// <param name="iconidx">The index of the icon to extract</param>
        /// <returns>An icon extracted from the file, or null.</returns>
        private static Bitmap ExtractNativeBitmap(string file, int iconidx)
        {
            IntPtr[] largeIcons = new IntPtr[] { IntPtr.Zero };
            IntPtr[] smallIcons = new IntPtr[] { IntPtr.Zero };

            try
            {
                // Asks for one icon of each size, but only the small handle is used for the
                // bitmap.
                if (NativeMethods.ExtractIconEx(file, iconidx, smallIcons, largeIcons, 1) > 0)
                {
                    if (smallIcons[0] != IntPtr.Zero)
                    {
                        return Bitmap.FromHicon(smallIcons[0]);
                    }
                }

                return null;
            }
            catch
            {
                return null;
            }
            finally
            {
                // Both handles are destroyed on every path, including after FromHicon, which
                // copies the icon into the bitmap.
                smallIcons.Where(x => x != IntPtr.Zero).Each(x => NativeMethods.DestroyIcon(x));
                largeIcons.Where(x => x != IntPtr.Zero).Each(x => NativeMethods.DestroyIcon(x));
            }
        }

        /// <summary>
        /// Extract a managed bitmap that has a specified bitmap file, loaded from the internal resource archive for a particular type (for standard SSIS and Flat File)
        /// </summary>
        /// <param name="typeName">The full name of a type that is in the file (task or component) containing the resource</param>
        /// <param name="resName">The icon resource name. If you have only the file name, just add .bmp.</param>
        /// <returns>A Bitmap, or null if the bitmap could not be found</returns>
        private static Bitmap ExtractManagedBitmap(string typeName, string resName)
        {
            // Type.GetType resolves only names it can load: an assembly-qualified name or a type
            // in an already reachable assembly; otherwise null.
            Type type = Type.GetType(typeName);
            if (type == null)
            {
                return null;
            }

            try
            {
                Stream pictureStream = type.Assembly.GetManifestResourceStream(resName);
                if (pictureStream == null)
                {
                    return null;
                }

                // Requests the 32x32 image from the icon resource; bad data throws and is turned
                // into null.
                return new Icon(pictureStream, 32, 32).ToBitmap();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Extract a managed bitmap that has a specified bitmap file, loaded from the internal resource archive for a particular type (for standard SSIS and Flat File)
        /// </summary>
        /// <param name="assembly">The assembly to look in for the resource</param>
        /// <param name="resName">The icon resource name. If you have only the file name, just add .bmp.</param>
        /// <returns>A Bitmap, or null if the bitmap could not be found</returns>
        private static Bitmap ExtractManagedBitmap(Assembly assembly, string resName)
        {
            // Null when the designer assembly was not found at startup.
            if (assembly == null)
            {
                return null;
            }

            try
            {
                Stream pictureStream = assembly.GetManifestResourceStream(resName);
                if (pictureStream == null)
                {
                    return null;
                }

                return new Icon(pictureStream, 32, 32).ToBitmap();
            }
            catch
            {
                return null;
            }
        }
    }
}
