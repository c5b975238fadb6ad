/*
 * Keeps one process-wide table from XML namespace to converter function. Callers register
 * converters by namespace and LoadDesignTimeProperties asks for one per element. Lookups for
 * unregistered namespaces fall back to XElementConverter.Convert.
 */
#region usings

using System;
using GarbeNix.CarbonFramework;
using System.Collections.Generic;
using System.Xml.Linq;

#endregion

namespace GarbeNix.Common.Providers.Ssis2017
{
    internal class InnerObjectConverters
    {
        
        /// <summary>
        /// The true argument makes Lazy build the single instance only once, even when first
        /// accessed from several threads at once.
        /// </summary>
        static readonly Lazy<InnerObjectConverters> Instance = new Lazy<InnerObjectConverters>(() => new InnerObjectConverters(),true);
        private InnerObjectConverters()
        {
            
        }
        

        public static void RegisterConverter(string xmlNameSpace, Func<XElement, ICarbonObject> converter)
        {
            // Registering a namespace again replaces its earlier converter.
            Instance.Value._converters[xmlNameSpace] = converter;
        }

        readonly Dictionary<string, Func<XElement, ICarbonObject>> _converters = new Dictionary<string, Func<XElement, ICarbonObject>>();

        public static Func<XElement, ICarbonObject> GetConverter(string xmlNameSpace)
        {
            Func<XElement, ICarbonObject> converter;

            // A null namespace makes the Dictionary throw ArgumentNullException rather than fall
            // back.
            if (!Instance.Value._converters.TryGetValue(xmlNameSpace, out converter))
                return XElementConverter.Convert;

            return converter;
        }
    }
}
