namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using Microsoft.ReportingServices.RdlObjectModel;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Data;
    using System.Globalization;
    
    
    /// <summary>
    /// RdlomQueryParameter provides extraction methods and types for QueryParameter.
    /// </summary>
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomQueryParameter : GarbeNix.Common.Providers.Ssrs.RdlomExtractBase
    {
        /// <summary>
        /// Reads the given QueryParameter into the CarbonFramework.ICarbonObject.
        /// </summary>
        /// <param name="originalObject"> QueryParameter containing the input data. </param>
        /// <param name="carbonObject"> CarbonFramework.ICarbonObject to fill with the input data. </param>
        /// <param name="filterProvider"> Filters the specific data read from originalObject from being added to the CarbonFramework.ICarbonObject. </param>
        /// <param name="reporter"> Provides the ability to span a sub reporter to keep track of progression independently. </param>
        /// <param name="referenceResolver"> Provides the ability to keep track of references indefinitely. </param>
        /// <param name="itemIndex"> Index for the item in relation to its parent item(s). </param>
        /// <param name="itemsCount"> Total number of instances being processed. </param>
        /// <returns> The CarbonFramework.ICarbonObject that was read from the original object. </returns>
        public static GarbeNix.CarbonFramework.ICarbonObject Read(Microsoft.ReportingServices.RdlObjectModel.QueryParameter originalObject, GarbeNix.CarbonFramework.ICarbonObject carbonObject, GarbeNix.CarbonFramework.IFilterProvider filterProvider, GarbeNix.CarbonFramework.Providers.IProgressReporter reporter, GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : QueryParameter", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            // property AllowBlank of type bool?
            CreateProperty<bool?>(carbonObject, "AllowBlank", () => originalObject.AllowBlank, filterProvider);
            
            // property Caption of type string
            CreateProperty<string>(carbonObject, "Caption", () => originalObject.Caption, filterProvider);
            
            // property DbType of type DbType?
            CreateProperty<DbType?>(carbonObject, "DbType", () => originalObject.DbType, filterProvider);
            
            // property DefaultValue of type DefaultValue
            CreateObject<DefaultValue>(carbonObject, "DefaultValue", () => originalObject.DefaultValue, RdlomDefaultValue.Read, filterProvider, reporter, referenceResolver);
            
            // property IsMultiValued of type bool?
            CreateProperty<bool?>(carbonObject, "IsMultiValued", () => originalObject.IsMultiValued, filterProvider);
            
            // property IsNullable of type bool?
            CreateProperty<bool?>(carbonObject, "IsNullable", () => originalObject.IsNullable, filterProvider);
            
            // property Name of type string
            CreateProperty<string>(carbonObject, "Name", () => originalObject.Name, filterProvider);
            
            // property UserDefined of type bool
            CreateProperty<bool>(carbonObject, "UserDefined", () => originalObject.UserDefined, filterProvider);
            
            // property ValidValuesDataSet of type DataSet
            CreateObject<Microsoft.ReportingServices.RdlObjectModel.DataSet>(carbonObject, "ValidValuesDataSet", () => originalObject.ValidValuesDataSet, RdlomDataSet.Read, filterProvider, reporter, referenceResolver);
            
            // property ValidValuesDataSetLabelField of type string
            CreateProperty<string>(carbonObject, "ValidValuesDataSetLabelField", () => originalObject.ValidValuesDataSetLabelField, filterProvider);
            
            // property ValidValuesDataSetQueryParameterReference of type string
            CreateProperty<string>(carbonObject, "ValidValuesDataSetQueryParameterReference", () => originalObject.ValidValuesDataSetQueryParameterReference, filterProvider);
            
            // property ValidValuesDataSetValueField of type string
            CreateProperty<string>(carbonObject, "ValidValuesDataSetValueField", () => originalObject.ValidValuesDataSetValueField, filterProvider);
            
            // property Value of type ReportExpression
            CreateProperty<ReportExpression>(carbonObject, "Value", () => originalObject.Value, filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            
            return carbonObject;
        }
    }
}
