/*
 * Two reflection helpers: one reads an assembly's embedded manifest resource as text, and one
 * probes whether an assembly can be loaded for reflection only, mapping common load failures to
 * false.
 */
namespace GarbeNix.Common.Helper
{
    using System;
    using System.Globalization;
    using System.IO;
    using System.Reflection;

    /// <summary>
    ///   Provides methods for accessing features in an assembly.
    /// </summary>
    public static class AssemblyHelper
    {
        #region Methods

        public static string ExtractResource(Assembly assembly, string resourceName)
        {
            if (assembly == null)
            {
                throw new ArgumentNullException("assembly");
            }

            if (string.IsNullOrEmpty(resourceName))
            {
                // An empty resource name is also rejected with ArgumentNullException.
                throw new ArgumentNullException("resourceName");
            }

            string contentString;
            using (Stream stream = assembly.GetManifestResourceStream(resourceName))
            {
                if (stream == null)
                {
                    // GetManifestResourceStream returns null for an unknown name, which is
                    // reported here as an ArgumentException naming the resource.
                    throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Resources.Common_ResourceNameCannotBeFound, resourceName), "resourceName");
                }

                // StreamReader decodes with its default UTF-8 encoding, switching if a byte order
                // mark is found.
                using (StreamReader reader = new StreamReader(stream))
                {
                    contentString = reader.ReadToEnd();
                }
            }

            return contentString;
        }

        public static bool DoesAssemblyExist(string assemblyPath, bool loadFromPath)
        {
            if (assemblyPath == null)
            {
                throw new ArgumentNullException("assemblyPath");
            }

            try
            {
                // The reflection-only context loads metadata without running the assembly's code.
                // With loadFromPath false, the string is passed as an assembly display name
                // instead of a file path.
                Assembly test = loadFromPath ? Assembly.ReflectionOnlyLoadFrom(assemblyPath) : Assembly.ReflectionOnlyLoad(assemblyPath);

                if (test != null)
                {
                    return true;
                }
            }
            catch (FileNotFoundException)
            {
                return false;
            }
            catch (FileLoadException)
            {
                return false;
            }
            catch (BadImageFormatException)
            {
                return false;
            }
            catch (System.Security.SecurityException)
            {
                return false;
            }
            catch (PathTooLongException)
            {
                return false;
            }
            catch (ArgumentException)
            {
                return false;
            }

            // Reached only if the load returned null without throwing; exception types not caught
            // above propagate to the caller.
            return false;
        }

        #endregion
    }
}
