/*
 * Copies the settings of a report server ItemParameter onto an ICarbonObject. Six attributes are
 * written as named properties through the inherited CreateProperty, and each value is passed as a
 * lambda. Default values are added only to an existing child at DefaultValue/Values/Item. Each one
 * is written there as a numbered property.
 */
namespace GarbeNix.Common.Providers.Ssrs.WebObjectReaders
{
    using System;
    using System.Globalization;
    using System.ServiceModel;
    using CarbonFramework;
    using CarbonFramework.Providers;
    using ReportServer2010WebService;

    /// <summary>
    /// Modifies the parameters we have derived from a webservice call.
    /// </summary>
    public class ReportParameterModifier : ProviderExtractBase
    {
        #region -- Public Static Methods --
        /// <summary>
        /// Applies the specified original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <exception cref="System.ArgumentNullException">
        /// originalObject
        /// or
        /// carbonObject
        /// or
        /// filterProvider
        /// </exception>
        public static void Apply(ItemParameter originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // The source object and the target object are both checked for null before any
            // property is written.
            if (originalObject == null)
            {
                throw new ArgumentNullException("originalObject");
            }

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            //Add property

            CreateProperty(carbonObject, "AllowBlank",
                    () => originalObject.AllowBlank, filterProvider);
            
            // The server's ParameterTypeName is stored under the name DataType.
            CreateProperty(carbonObject, "DataType",
                         () => originalObject.ParameterTypeName, filterProvider);

            CreateProperty(carbonObject, "MultiValue",
                    () => originalObject.MultiValue, filterProvider);

            CreateProperty(carbonObject, "Nullable",
                    () => originalObject.Nullable, filterProvider);

            CreateProperty(carbonObject, "Prompt",
                    () => originalObject.Prompt, filterProvider);

            // QueryParameter is stored under the name UsedInQuery.
            CreateProperty(carbonObject, "UsedInQuery",
                   () => originalObject.QueryParameter, filterProvider);

            //Default Values
            if (originalObject.DefaultValues != null)
            {
                // When the item child is missing, no default values are written; this method never
                // creates that path.
                ICarbonObject valuesCarbon = carbonObject.GetObjectByPath("DefaultValue/Values/Item");

                if (valuesCarbon != null)
                {
                    // The counter is incremented before use, so names start at 1. For defaults "A"
                    // and "B", the properties written are "Item Value 1" = "A" and "Item Value 2"
                    // = "B".
                    int index = 0;
                    foreach (string value in originalObject.DefaultValues)
                    {
                        index++;
                        // The invariant culture keeps the number in each property name independent
                        // of the user's locale.
                        valuesCarbon.Properties.Set(new CarbonProperty(string.Format(CultureInfo.InvariantCulture, "Item Value {0}", index),
                                                                       "System.Nullable`1[[Microsoft.ReportingServices.RdlObjectModel.ReportExpression]]", value));
                    }
                }
            }

        }
        #endregion ==========
    }
}
