namespace GarbeNix.Common.Providers.Ssrs.WebObjectReaders
{
    using CarbonFramework;
    using CarbonFramework.Providers;
    using ReportServer2010WebService;
    using System;


    /// <summary>
    /// Modifies the data source derived by a web service call.
    /// </summary>
    public class ReportDataSourceModifier : ProviderExtractBase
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
        public static void Apply(DataSource originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider )
        {
            // Only the public overloads taking DataSource and DataSourceDefinition check their
            // arguments; the DataSourceReference overload does not.
            if (originalObject == null)
            {
                throw new ArgumentNullException("originalObject");
            }

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            //Check that our filter is valid
            if (filterProvider == null)
            {
                throw new ArgumentNullException("filterProvider");
            }

            // The item is either a shared reference or an embedded definition; the two as-casts
            // pick which overload fills the object, and any other item adds nothing.
            DataSourceReference reference = originalObject.Item as DataSourceReference;
            if (reference != null)
            {
                Apply(reference, carbonObject, filterProvider);
            }

            DataSourceDefinition definition = originalObject.Item  as DataSourceDefinition;

            if (definition != null)
            {
                Apply(definition, carbonObject, filterProvider);
            }
        }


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
        public static void Apply(DataSourceReference originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            // A reference sets IsReference true and leaves the connection details to the shared
            // source it points at.
            CreateProperty(carbonObject, "DataSourceReference",
                           () => originalObject.Reference, filterProvider);
            CreateProperty(carbonObject, "IsReference",
                           () => true, filterProvider);
        }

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
        public static void Apply(DataSourceDefinition originalObject, ICarbonObject carbonObject, 
            IFilterProvider filterProvider)
        {
            if (originalObject == null)
            {
                throw new ArgumentNullException("originalObject");
            }

            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // An embedded definition writes an empty reference and IsReference false so the two
            // cases stay distinct for readers of the object.
            CreateProperty(carbonObject, "DataSourceReference",
                           () => string.Empty, filterProvider);
            CreateProperty(carbonObject, "IsReference",
                           () => false, filterProvider);

            CreateProperty(carbonObject, "ImpersonateUser",
                           () => originalObject.ImpersonateUser, filterProvider);
            CreateProperty(carbonObject, "WindowsCredentials",
                           () => originalObject.WindowsCredentials, filterProvider);

            // Connection properties are only added when the object has none yet, so an existing
            // ConnectionProperties child is never overwritten.
            ICarbonObject obj = carbonObject.GetObjectByPath("ConnectionProperties");

            if (obj == null)
            {
                obj = new CarbonObject("ConnectionProperties", "Microsoft.ReportingServices.RdlObjectModel.ConnectionProperties");
                carbonObject.Add(obj);

                CreateProperty(obj, "ConnectString", () => originalObject.ConnectString, filterProvider);
                CreateProperty(obj, "DataProvider", () => originalObject.Extension, filterProvider);
                // IntegratedSecurity is true only when credentials are retrieved as Integrated;
                // every other retrieval mode maps to false.
                CreateProperty(obj, "IntegratedSecurity", () => originalObject.CredentialRetrieval == CredentialRetrievalEnum.Integrated, filterProvider);
                CreateProperty(obj, "Prompt", () => originalObject.Prompt, filterProvider);
            }
        }
        #endregion ==========
    }
}
