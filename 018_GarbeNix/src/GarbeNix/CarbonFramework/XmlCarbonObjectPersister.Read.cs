using System;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    public static partial class XmlCarbonObjectPersister
    {
        /// <summary>
        /// Reads an Object element written by <see cref="ToXElement"/>: its properties, references and
        /// child objects. The object itself is made by <paramref name="createObject"/> from its name
        /// and type; child objects are plain <see cref="CarbonObject"/>s.
        /// </summary>
        private static T FromXElement<T>(XElement element, Func<string, string, T> createObject) where T : ICarbonObject
        {
            string name = null, type = null;
            if (!element.StoreChildAttribute("name", x => name = x))
            {
                throw new InvalidDataException("Object element did not have name attribute.");
            }

            if (!element.StoreChildAttribute("type", x => type = x))
            {
                throw new InvalidDataException("Object element did not have type attribute.");
            }

            var carbonObject = createObject(name, type);

            var propertiesElement = element.Element("Properties");
            if (propertiesElement != null)
            {
                GetPropertiesFromElement(propertiesElement).Each(x => carbonObject.Properties.Set(x));
            }

            var referencesElement = element.Element("References");
            if (referencesElement != null)
            {
                GetCarbonObjectReferencesFromElement(referencesElement).Each(x => carbonObject.AddReference(x));
            }

            element.Elements("Object").Each(x => carbonObject.Add(FromXElement(x, (childName, childType) => new CarbonObject(childName, childType))));

            return carbonObject;
        }
    }
}
