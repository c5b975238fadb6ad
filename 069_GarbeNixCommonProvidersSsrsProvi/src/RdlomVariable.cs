#pragma warning disable

namespace GarbeNix.Common.Providers.SsrsProviderShell.Models
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;    
    using GarbeNix.Common.Providers.Ssrs;
    using OriginalObject = Microsoft.ReportingServices.RdlObjectModel.Variable;
    using System;
    using System.ComponentModel.Design;
    using System.Globalization;
    
    /// <summary>
    /// Provides methods to process "Microsoft.ReportingServices.RdlObjectModel.Variable" objects
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class RdlomVariable : RdlomExtractBase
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
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : {2}", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName, "Variable"));

            // handle string properties
            ProviderExtractBase.CreateProperty(
                    carbonObject: carbonObject, 
                    propertyKey: "Name", 
                    propertyGetter: () => originalObject.Name, 
                    filterProvider: filterProvider);
            
            ProviderExtractBase.CreateProperty(
                    carbonObject: carbonObject, 
                    propertyKey: "Value", 
                    propertyGetter: () => originalObject.Value, 
                    filterProvider: filterProvider);

            // handle value type properties
            ProviderExtractBase.CreateProperty(
                    carbonObject: carbonObject, 
                    propertyKey: "Writable", 
                    propertyGetter: () => originalObject.Writable, 
                    filterProvider: filterProvider);
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }
    }
}
#pragma warning restore
