using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Type related helper methods.
    /// </summary>
    public static class TypeHelper
    {
        /// <summary>
        /// The name of the full name attribute, on variable element that is used to save/load type safely.
        /// </summary>
        public const string FullNameAttributeName = "fullName";

        /// <summary>
        /// The name of the versionless assembly qualified name attribute, on variable element that is used to save/load type safely.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Unversioned", Justification = "Is correct.")]
        public const string UnversionedAssemblyQualifiedNameAttributeName = "unversionedAssemblyQualifiedName";

        /// <summary>
        /// The name of the assembly qualified name attribute, on variable element that is used to save/load type safely.
        /// </summary>
        public const string AssemblyQualifiedNameAttributeName = "assemblyQualifiedName";

        /// <summary>
        /// Only loaded assemblies whose names start with one of these, ignoring case, are searched
        /// when name lookups fail.
        /// </summary>
        private static readonly string[] KnownAssemblyPrefixes = new[] { "mscorlib", "System", "Microsoft.VisualStudio.QualityTools", "NUnit.Framework", "GarbeNix" };

        /// <summary>
        /// Extracts the unversioned assembly qualified name for the specified type.
        /// </summary>
        /// <param name="type">The type to extract qualified name from.</param>
        /// <returns>The unversioned qualified name of the specified <paramref name="type"/>.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Unversioned", Justification = "Is correct.")]
        public static string UnversionedAssemblyQualifiedName(this Type type)
        {
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            return StripVersionFromAssemblyQualifiedName(type.AssemblyQualifiedName);
        }

        /// <summary>
        /// Strips the version from assembly qualified name, that might include it, leaving a unversioned qualifier for type retrieval.
        /// </summary>
        /// <param name="assemblyQualifiedName">Name of the assembly qualified.</param>
        public static string StripVersionFromAssemblyQualifiedName(string assemblyQualifiedName)
        {
            if (assemblyQualifiedName == null)
            {
                return null;
            }

            // Matches ", Version=" first so the leading comma goes with it; a bare "Version=" is
            // the fallback, e.g. at the start of the string.
            int versionIndex = assemblyQualifiedName.IndexOf(", Version=", StringComparison.OrdinalIgnoreCase);
            if (versionIndex < 0)
            {
                versionIndex = assemblyQualifiedName.IndexOf("Version=", StringComparison.OrdinalIgnoreCase);
                if (versionIndex < 0)
                {
                    return assemblyQualifiedName;
                }
            }

            // can be: ", Version=", [versionIndex] "Culture..."
            int cultureIndex = assemblyQualifiedName.IndexOf(",", versionIndex + 1, StringComparison.OrdinalIgnoreCase);
            // No comma after Version means it is the last part, so everything from the version on
            // is cut, e.g. "T, A, Version=1.0" gives "T, A".
            if (cultureIndex <= 0)
            {
                return StripVersionFromAssemblyQualifiedName(assemblyQualifiedName.Substring(0, versionIndex));
            }

            // Version in the middle: the text between it and the next comma is removed, e.g. "T,
            // A, Version=1.0, Culture=neutral" gives "T, A, Culture=neutral".
            if (versionIndex > 0)
            {
                return StripVersionFromAssemblyQualifiedName(assemblyQualifiedName.Substring(0, versionIndex) + assemblyQualifiedName.Substring(cultureIndex));
            }

            // Version at index 0: the string starts with the version, so only the text after the
            // next comma is kept, trimmed.
            return StripVersionFromAssemblyQualifiedName(assemblyQualifiedName.Substring(cultureIndex + 1).Trim());
        }

        /// <summary>
        /// Parses an object of <paramref name="type"/> from the specified <paramref name="value"/> string.
        /// </summary>
        /// <param name="type">The type of object that will be produced, from the provided <paramref name="value"/>.</param>
        /// <param name="value">The string value to convert to an object.</param>
        /// <returns>An instance of <paramref name="type"/> built from <paramref name="value"/>.</returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Need to suppress any exception")]
        public static object ParseObjectFromString(this Type type, string value)
        {
            if (type == null)
            {
                return null;
            }

            // Any conversion failure, including an unconvertible value or a null one, gives null
            // rather than an exception.
            var tc = TypeDescriptor.GetConverter(type);
            try
            {
                return tc.ConvertFromString(value);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Known assembly prefixes for LegiTest.
        /// </summary>
        public static IEnumerable<string> LegiTestExceptionAssemblyNamePrefixes
        {
            get
            {
                foreach (string knownAssemblyPrefix in KnownAssemblyPrefixes)
                {
                    yield return knownAssemblyPrefix;
                }
            }
        }

        /// <summary>
        /// Produces an element, having elementName as its name, from the specified type.
        /// Only stored information is assemblyQualified type name, and shortened assembly qualified type name.
        /// See <see cref="TypeFromXElement" /> for more information.
        /// </summary>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="type">The type.</param>
        /// <returns><see cref="XElement"/> that contains required information about the specified <paramref name="type"/>.</returns>
        public static XElement TypeToXElement(string elementName, Type type)
        {
            if (string.IsNullOrWhiteSpace(elementName))
            {
                throw new ArgumentNullException("elementName");
            }

            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            string assemblyQualifiedName = type.AssemblyQualifiedName;
            string unversionedAssemblyQualifiedName = StripVersionFromAssemblyQualifiedName(assemblyQualifiedName);

            return new XElement(elementName,
                                assemblyQualifiedName.ToXAttribute(AssemblyQualifiedNameAttributeName),
                                unversionedAssemblyQualifiedName.ToXAttribute(UnversionedAssemblyQualifiedNameAttributeName),
                                type.FullName.ToXAttribute(FullNameAttributeName));
        }

        /// <summary>
        /// Reads, the information produced by <see cref="TypeToXElement"/> from the specified <paramref name="element" />.
        /// </summary>
        /// <param name="element">The element that contains serialized type.</param>
        /// <returns>The type the <paramref name="element"/> contains.</returns>
        public static Type TypeFromXElement(this XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Lookup order: full assembly qualified name, then the one with no version, then the
            // bare full name, then a search of loaded assemblies.
            Type responseType;

            // NOTE: This order is very important... we want to first try the assembly qualified name because it's first, then unversioned qualified name
            // then if all else fails we will then try to use the name

            // first lets try the actual assembly qualified name, we want to try this first just in case the user wants to use a specific assembly
            string assemblyQualifiedName = element.GetChildAttributeValue(AssemblyQualifiedNameAttributeName);
            if (!string.IsNullOrWhiteSpace(assemblyQualifiedName))
            {
                // Loading a named assembly can throw despite throwOnError false, e.g. a missing,
                // bad-image or version-conflicting file; these fall through to the next lookup.
                try
                {
                    responseType = Type.GetType(assemblyQualifiedName, false);
                }
                catch (System.IO.FileLoadException)
                {
                    responseType = null;
                }
                catch (TypeLoadException)
                {
                    responseType = null;
                }
                catch (System.Reflection.TargetInvocationException)
                {
                    responseType = null;
                }
                catch (System.IO.FileNotFoundException)
                {
                    responseType = null;
                }
                catch (BadImageFormatException)
                {
                    responseType = null;
                }

                if (responseType != null)
                {
                    return responseType;
                }
            }

            string unversionedAssemblyQualifiedName = element.GetChildAttributeValue(UnversionedAssemblyQualifiedNameAttributeName);
            if (!string.IsNullOrWhiteSpace(unversionedAssemblyQualifiedName))
            {
                // Unlike the first lookup, load exceptions from this call and the next are not
                // caught and reach the caller.
                responseType = Type.GetType(unversionedAssemblyQualifiedName, false);
                if (responseType != null)
                {
                    return responseType;
                }
            }

            string fullTypeName = element.GetChildAttributeValue(FullNameAttributeName);
            if (!string.IsNullOrWhiteSpace(fullTypeName))
            {
                responseType = Type.GetType(fullTypeName, false);
                if (responseType != null)
                {
                    return responseType;
                }
            }

            // Returns null when no attribute matches any type in the filtered assemblies.
            return FindTypeByStrippingVersionLookup(assemblyQualifiedName, unversionedAssemblyQualifiedName, fullTypeName);
        }

        private static Type FindTypeByStrippingVersionLookup(string assemblyQualifiedName, string unversionedAssemblyQualifiedName, string fullTypeName)
        {
            // finally if we couldn't find it above lets try to do smart name checking and assembly matching by stripping version removing 
            // the "blind" spot caused by source controlled legiTest assemblies
            IEnumerable<System.Reflection.Assembly> filteredAssemblies =
                AppDomain.CurrentDomain.GetAssemblies()
                         .ToList()
                         .Where(assembly => LegiTestExceptionAssemblyNamePrefixes.Any(prefix => assembly.GetName().Name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)));
            Type responseType = null;
            foreach (var assembly in filteredAssemblies)
            {
                IList<Type> exportedTypes;
                try
                {
                    // When some types fail to load, the ones that did load are still searched.
                    exportedTypes = assembly.GetTypes().ToList();
                }
                catch (System.Reflection.ReflectionTypeLoadException re)
                {
                    exportedTypes = re.Types.Where(t => t != null).ToList();
                }

                // A type matches on any of the three names; the first assembly in load order with
                // a match wins.
                responseType = exportedTypes.FirstOrDefault(x => x.AssemblyQualifiedName == assemblyQualifiedName || StripVersionFromAssemblyQualifiedName(x.AssemblyQualifiedName) == unversionedAssemblyQualifiedName || x.FullName == fullTypeName);
                if (responseType != null)
                {
                    break;
                }
            }

            return responseType;
        }
    }
}
