using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// An attribute used to indicate methods that when invoked write output data tables used by LegiTest.
    /// </summary>
    /// <seealso cref="System.Attribute" />
    /// <example>
    /// Sample production of data sources:
    /// <code>
    /// public class MyClass
    /// {
    ///     <b>[DataSourceEmitter(@"path to my output data source")]</b>
    ///     public <see cref="IGrid"/> GetTestData()
    ///     {
    ///         // return some IGrid
    ///         // ... maybe used ToGrid(...) extensions, etc. from GarbeNix.Common.Sql.RowStoreGrid namespace.
    ///     }
    /// }
    /// </code>
    /// </example>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class DataSourceEmitter : Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataSourceEmitter"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <exception cref="ArgumentNullException">if <paramref name="fileName"/> is <c>null</c>, empty, or only whitespaces.</exception>
        public DataSourceEmitter(string fileName)
        {
            if (String.IsNullOrWhiteSpace(fileName)) throw new ArgumentNullException("fileName");
            this.FileName = fileName;
        }

        /// <summary>
        /// Calls every method marked with this attribute, without arguments, and writes the grid it
        /// returns to the attribute's file; a marked method that needs an instance or parameters
        /// makes Invoke throw.
        /// </summary>
        private static void SearchDataSourceGenerators()
        {
            // Both queries are forced with ToList, so the loaded assemblies and methods are
            // captured before any marked method runs and loads more.
            foreach (var method in 
                (from assembly in AppDomain.CurrentDomain.GetAssemblies().Where(IsSearchableAssembly).ToList()
                    from method in Modules(assembly)
                    where IsDataSourceEmitter(method)
                    select method)
                .ToList())
            {
                var des = 
                    method.GetCustomAttributes(typeof(DataSourceEmitter), false).FirstOrDefault() as DataSourceEmitter;

                if (null != des)
                {
                    var grid = method.Invoke(null, new object[0]) as IGrid;
                    // A method that returns something other than an IGrid writes no file.
                    if (null != grid)
                    {
                        var xml = ToXml(grid);
                        // Overwrites the file each time; two methods naming one file leave only
                        // the last one written.
                        File.WriteAllText(des.FileName, xml.ToString());
                    }
                }
            }
        }

        /// <summary>
        /// The search runs the first time the attribute type is used, including when reading the
        /// attribute itself, so it runs once per AppDomain; an exception thrown there fails type
        /// initialization.
        /// </summary>
        static DataSourceEmitter()
        {
            SearchDataSourceGenerators();
        }

        /// <summary>
        /// Gets the name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public String FileName { get; }

        /// <summary>
        /// Reads the source value as a string encoded value created by a <see cref="GarbeNix.Common.Sql.RowStoreGrid.ITypeHandler"/>.
        /// </summary>
        /// <param name="type">The type to be stored.</param>
        /// <param name="sourceValue">The source value, a string, that is a base-64 binary encoded representation of the original written value.</param>
        /// <returns>The re-read value as an <see cref="System.Object"/>.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "leaveOpen = true")]
        public static object Read(Type type, String sourceValue)
        {
            if (null == type) throw new ArgumentNullException("type");
            // Null or empty text reads back as null without calling the type handler.
            if (String.IsNullOrEmpty(sourceValue)) return null;
            ITypeComparer typeHandler = TypeHandlerFactory.Create(type);
            // The text must be valid base-64, or FromBase64String throws FormatException.
            using (MemoryStream stream = new MemoryStream(Convert.FromBase64String(sourceValue)))
            {
                using (BinaryReader reader = new BinaryReader(stream, Encoding.UTF8, true))
                {
                    object value = typeHandler.Read(reader);
                    // A stored database null reads back as a plain null.
                    if (value == DBNull.Value) return null;
                    return value;
                }
            }
        }

        ///<summary>
        ///Transforms the specified grid into an enumerable collection.
        ///</summary>
        ///<param name="grid">The grid.</param>
        ///<returns>A sequence of object collections representing each value for physical output to a file.</returns>
        public static IEnumerable<object[]> Transform(IGrid grid)
        {
            return grid.Select(x => x.ToArray());
        }

        ///<summary>
        ///Copies the key/values pair collection from the source collection to the target collection, overwriting any common keys.
        ///</summary>
        ///<param name="source">The source.</param>
        ///<param name="target">The target.</param>
        ///<exception cref="System.ArgumentNullException"/>
        public static void CopyToResources(IDictionary<string, object> source, IDictionary<string, object> target)
        {
            if (null == source) throw new ArgumentNullException("source");
            if (null == target) throw new ArgumentNullException("target");
            foreach (var kvp in source)
            {
                target[kvp.Key] = kvp.Value;
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "leaveOpen = true")]
        private static XElement ToXml(IDataGrid sourceTable)
        {
            XElement dataSourceRoot = new XElement("TestCases");
            using (MemoryStream stream = new MemoryStream())
            {
                using (BinaryWriter writer = new BinaryWriter(stream, Encoding.UTF8, true))
                {
                    foreach (IGridRow row in sourceTable)
                    {
                        XElement xrow = new XElement("TestCase");
                        for (int i = 0; i < sourceTable.ColumnCount; i++)
                        {
                            // The stream is cleared before each cell so that each XML element
                            // holds only that cell's bytes.
                            stream.SetLength(0);
                            ITypeHandler th = sourceTable.TypeHandlers[i];
                            th.Write(row, writer);
                            // Element names come from cleaned column names, as raw column names
                            // may not be valid XML names.
                            xrow.Add(new XElement(NameCleaner.GetCleanName(th.ColumnName), Convert.ToBase64String(stream.ToArray())));
                        }
                        dataSourceRoot.Add(xrow);
                    }
                }
            }
            return dataSourceRoot;
        }

        private static bool IsSearchableAssembly(Assembly assembly)
        {
            // Skips assemblies whose full name starts with "microsoft" or "system" in any case, so
            // any other assembly with such a prefix is skipped too.
            return 
                !assembly.FullName.StartsWith("microsoft", StringComparison.OrdinalIgnoreCase) 
             && !assembly.FullName.StartsWith("system", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Attribute lookup can fail on types that do not load; such methods are treated as
        /// unmarked.
        /// </summary>
        private static bool IsDataSourceEmitter(MethodInfo method)
        {
            try
            {
                return method.GetCustomAttributes(typeof (DataSourceEmitter), false).Any();
            }
            catch (TypeLoadException)
            {
                return false;
            }
            catch (System.InvalidOperationException)
            {
                return false;
            }
        }

        /// <summary>
        /// An assembly whose types cannot be loaded gives no methods instead of stopping the whole
        /// search.
        /// </summary>
        private static IEnumerable<MethodInfo> Modules(Assembly assembly)
        {
            try
            {
                // GetMethods returns only public methods, so non-public marked methods are never
                // found.
                return assembly.GetTypes().SelectMany(x => x.GetMethods());
            }
            catch (TypeLoadException)
            {
                return Enumerable.Empty<MethodInfo>();
            }
            catch (System.IO.FileLoadException)
            {
                return Enumerable.Empty<MethodInfo>();
            }
            catch (ReflectionTypeLoadException)
            {
                return Enumerable.Empty<MethodInfo>();
            }
        }
    }
}
