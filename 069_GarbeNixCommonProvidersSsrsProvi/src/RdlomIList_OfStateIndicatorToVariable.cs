using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using Microsoft.ReportingServices.RdlObjectModel;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssrs;

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfStateIndicator : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<StateIndicator> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfStateIndicator",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateCollection<StateIndicator, IList<StateIndicator>>(originalObject, carbonObject, RdlomStateIndicator.Read, (item) => { return item.Name; }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfStateIndicator
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfString : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<string> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfString",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int indexN = 0;
            CarbonObject collectionObject = new CarbonObject("Item", typeof(string));
            carbonObject.Add(collectionObject);
            foreach (String entry in originalObject)
            {
                indexN++;
                collectionObject.Properties.Set(new CarbonProperty(string.Format("Item Value {0}", indexN), typeof(string), Convert.ToString(entry, CultureInfo.CurrentCulture)));
            }
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfString
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfTablixCell : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<TablixCell> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfTablixCell",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int ItemIndex = 0;
            CreateCollection<TablixCell, IList<TablixCell>>(originalObject, carbonObject, RdlomTablixCell.Read, (item) => { return CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfTablixCell
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfTablixColumn : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<TablixColumn> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfTablixColumn",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int ItemIndex = 0;
            CreateCollection<TablixColumn, IList<TablixColumn>>(originalObject, carbonObject, RdlomTablixColumn.Read, (item) => { return CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfTablixColumn
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfTablixMember : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<TablixMember> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfTablixMember",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int ItemIndex = 0;
            CreateCollection<TablixMember, IList<TablixMember>>(originalObject, carbonObject, RdlomTablixMember.Read, (item) => { return CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfTablixMember
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfTablixRow : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<TablixRow> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfTablixRow",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int ItemIndex = 0;
            CreateCollection<TablixRow, IList<TablixRow>>(originalObject, carbonObject, RdlomTablixRow.Read, (item) => { return CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfTablixRow
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfTextRun : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<TextRun> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfTextRun",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            int ItemIndex = 0;
            CreateCollection<TextRun, IList<TextRun>>(originalObject, carbonObject, RdlomTextRun.Read, (item) => { return CreateLabel("Item", ref ItemIndex); }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfTextRun
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomIList_OfVariable : RdlomExtractBase
    {
        public static ICarbonObject Read(IList<Variable> originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Began Processing Object {0}.{1} : IList_OfVariable",carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            CreateCollection<Variable, IList<Variable>>(originalObject, carbonObject, RdlomVariable.Read, (item) => { return item.Name; }, filterProvider, reporter, referenceResolver);
            Logger.Info(string.Format(CultureInfo.CurrentCulture,"Finished Processing Object {0}",carbonObject.ObjectName));
            return carbonObject;
        }
    } // RdlomIList_OfVariable
} //GarbeNix.Common.Providers.SsrsProviderShell.Models
