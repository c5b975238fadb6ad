using System;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Text;
using System.Collections.Generic;
using System.Globalization;
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoEncoding : AmoExtractBase
    {
        public static ICarbonObject Read(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Encoding", 
        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
        carbonObject.ObjectName));

    Extract(() => ReadBodyName(originalObject, carbonObject, filterProvider));
    Extract(() => ReadCodePage(originalObject, carbonObject, filterProvider));
    Extract(() => ReadDecoderFallback(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
    Extract(() => ReadEncoderFallback(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
    Extract(() => ReadEncodingName(originalObject, carbonObject, filterProvider));
    Extract(() => ReadHeaderName(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsBrowserDisplay(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsBrowserSave(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsMailNewsDisplay(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsMailNewsSave(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
    Extract(() => ReadIsSingleByte(originalObject, carbonObject, filterProvider));
    Extract(() => ReadWebName(originalObject, carbonObject, filterProvider));
    Extract(() => ReadWindowsCodePage(originalObject, carbonObject, filterProvider));

    ProviderExtractBase.Logger.Info(
        string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", 
        carbonObject.ObjectName));

   return carbonObject;
}

        private static void ReadBodyName(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject,"BodyName", () => originalObject.BodyName, filterProvider);
         }
        private static void ReadCodePage(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject,"CodePage", () => originalObject.CodePage, filterProvider);
         }
        private static void ReadDecoderFallback(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<System.Text.DecoderFallback>(carbonObject,"DecoderFallback", () => originalObject.DecoderFallback, AmoDecoderFallback.Read, filterProvider, reporter, referenceResolver);            
        }
        private static void ReadEncoderFallback(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<System.Text.EncoderFallback>(carbonObject,"EncoderFallback", () => originalObject.EncoderFallback, AmoEncoderFallback.Read, filterProvider, reporter, referenceResolver);            
        }
        private static void ReadEncodingName(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject,"EncodingName", () => originalObject.EncodingName, filterProvider);
         }
        private static void ReadHeaderName(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject,"HeaderName", () => originalObject.HeaderName, filterProvider);
         }
        private static void ReadIsBrowserDisplay(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsBrowserDisplay", () => originalObject.IsBrowserDisplay, filterProvider);
         }
        private static void ReadIsBrowserSave(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsBrowserSave", () => originalObject.IsBrowserSave, filterProvider);
         }
        private static void ReadIsMailNewsDisplay(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsMailNewsDisplay", () => originalObject.IsMailNewsDisplay, filterProvider);
         }
        private static void ReadIsMailNewsSave(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsMailNewsSave", () => originalObject.IsMailNewsSave, filterProvider);
         }
        private static void ReadIsReadOnly(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsReadOnly", () => originalObject.IsReadOnly, filterProvider);
         }
        private static void ReadIsSingleByte(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Boolean>(carbonObject,"IsSingleByte", () => originalObject.IsSingleByte, filterProvider);
         }
        private static void ReadWebName(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<String>(carbonObject,"WebName", () => originalObject.WebName, filterProvider);
         }
        private static void ReadWindowsCodePage(Encoding originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<Int32>(carbonObject,"WindowsCodePage", () => originalObject.WindowsCodePage, filterProvider);
         }
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Encoding originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
        List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
        ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began reading dynamic children for object {0} : Encoding", parent.ObjectName));
   Extract(() => BrowseEncoderFallback(originalObject, parent, excludedTypeNames, nodes));
   Extract(() => BrowseDecoderFallback(originalObject, parent, excludedTypeNames, nodes));
   ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished loading from dynamic object {0}", parent.ObjectName));
   return nodes;
}
        private static void BrowseEncoderFallback(Encoding originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<System.Text.EncoderFallback>(parent, nodes,"EncoderFallback", () => originalObject.EncoderFallback, excludedTypeNames, AmoEncoderFallback.ReadDynamicNodes);
        }
        private static void BrowseDecoderFallback(Encoding originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode<System.Text.DecoderFallback>(parent, nodes,"DecoderFallback", () => originalObject.DecoderFallback, excludedTypeNames, AmoDecoderFallback.ReadDynamicNodes);
        }
}
}
