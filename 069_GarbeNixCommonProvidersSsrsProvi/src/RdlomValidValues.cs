#pragma warning disable

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;    
    using GarbeNix.Common.Providers.Ssrs;
    using OriginalObject = Microsoft.ReportingServices.RdlObjectModel.ValidValues;
    using System;
    using System.ComponentModel.Design;
    using System.Globalization;
    
    /// <summary>
    /// Provides methods to process "Microsoft.ReportingServices.RdlObjectModel.ValidValues" objects
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomValidValues : RdlomExtractBase
    {
        /// <summary>
        /// Process a source object into a CarbonObject
        /// </summary>
        /// <param name="originalObject">Object to process</param>
        /// <param name="carbonObject">Resulting CarbonObject to create</param>
        /// <param name="filterProvider">Filter to apply on properties</param>
        /// <param name="reporter">Reports progress, messages, and raised exceptions</param>
        /// <param name="referenceResolver">Used for setting references on carbon objects</param>
        /// <param name="itemIndex">The current index in the list</param>
        /// <param name="itemsCount">The total number of items in the list</param>
        /// <returns>CarbonObject created from originalObject</returns>
        public static ICarbonObject Read(OriginalObject originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "ValidValues"));

            // handle object properties
            ProviderExtractBase.CreateObject(
                   parent: carbonObject, 
                   objectName: "DataSetReference", 
                   value: () => originalObject.DataSetReference, 
                   converter: RdlomDataSetReference.Read, 
                   filterProvider: filterProvider, 
                   reporter: reporter, 
                   referenceResolver: referenceResolver);

            // handle list properties
            ProviderExtractBase.CreateObject(
                   parent: carbonObject, 
                   objectName: "ParameterValues", 
                   value: () => originalObject.ParameterValues, 
                   converter: RdlomIList_OfParameterValue.Read, 
                   filterProvider: filterProvider, 
                   reporter: reporter, 
                   referenceResolver: referenceResolver);

            // handle RdlObjectModel.ReportExpression properties
            ProviderExtractBase.CreateProperty(
                    carbonObject: carbonObject, 
                    propertyKey: "ValidationExpression", 
                    propertyGetter: () => originalObject.ValidationExpression, 
                    filterProvider: filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
#pragma warning restore
