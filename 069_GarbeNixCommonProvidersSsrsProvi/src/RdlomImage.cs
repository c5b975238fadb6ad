using System;
using System.CodeDom.Compiler;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using GarbeNix.UI.Helper;
using GarbeNix.Common.Helper;


namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomImage : RdlomExtractBase
    {
        private static void PostProcessCarbonObject(ref System.Drawing.Image originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {

            System.Drawing.Image image = GarbeNix.UI.Helper.ImageHelper.LimitTo(originalObject, new Size(2000, 2000));
            using (MemoryStream stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                carbonObject.Properties.Set("Image", ArrayCompression.CompressToBase64String(stream.ToArray()));
            }
        }

        public static ICarbonObject Read(System.Drawing.Image originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Image", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateProperty(carbonObject, propertyKey: "Flags", propertyGetter: () => { return originalObject.Flags; }, filterProvider: filterProvider);
            CreateProperty(carbonObject, propertyKey: "Height", propertyGetter: () => { return originalObject.Height; }, filterProvider: filterProvider);
            CreateProperty(carbonObject, propertyKey: "HorizontalResolution", propertyGetter: () => { return (float)originalObject.HorizontalResolution; }, filterProvider: filterProvider);
            CreateObject(carbonObject, objectName: "Palette", value: () => { return originalObject.Palette; }, converter: RdlomColorPalette.Read, filterProvider: filterProvider, reporter: reporter, referenceResolver: referenceResolver);
            CreateProperty(carbonObject, propertyKey: "PhysicalDimension", propertyGetter: () => { return originalObject.PhysicalDimension; }, filterProvider: filterProvider);
            CreateProperty(carbonObject, propertyKey: "PixelFormat", propertyGetter: () => { return (PixelFormat)originalObject.PixelFormat; }, filterProvider: filterProvider);
            CreateObject(carbonObject, objectName: "RawFormat", value: () => { return originalObject.RawFormat; }, converter: RdlomImageFormat.Read, filterProvider: filterProvider, reporter: reporter, referenceResolver: referenceResolver);
            CreateProperty(carbonObject, propertyKey: "Size", propertyGetter: () => { return originalObject.Size; }, filterProvider: filterProvider);
            CreateProperty(carbonObject, propertyKey: "VerticalResolution", propertyGetter: () => { return (float)originalObject.VerticalResolution; }, filterProvider: filterProvider);
            CreateProperty(carbonObject, propertyKey: "Width", propertyGetter: () => { return originalObject.Width; }, filterProvider: filterProvider);

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomImage

    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomImageFormat : RdlomExtractBase
    {
        public static ICarbonObject Read(System.Drawing.Imaging.ImageFormat originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : ImageFormat", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateProperty(carbonObject, propertyKey: "Guid", propertyGetter: () => { return originalObject.Guid; }, filterProvider: filterProvider);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomImageFormat
}
