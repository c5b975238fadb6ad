/*
 * Turns SSIS runtime objects into a tree of CarbonObject nodes that carry named properties.
 * CreateCarbonObject builds one node: its type name comes from a task catalog read once when the
 * class is first used, and every readable DTS property is copied onto it. CreateObjectTree and
 * AddChildren wrap a collection in a root node, then filter and convert its items and rename any
 * whose names collide before attaching them. LoadDesignTimeProperties runs on a node that is
 * already built, parsing its DesignTimeProperties XML and copying ShowAnnotation values onto
 * matching precedence constraint children, so it has an effect only once those children are in the
 * tree.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Data.SqlClient;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using System.Reflection;
using System.Data;
using System.IO;
using GarbeNix.CarbonFramework;
using System.Collections;
using GarbeNix.Common.Helper;
using System.Xml;
using System.Xml.Linq;

namespace App
{
    internal static class SsisTaskCatalog
    {
        /// <summary>
        /// The task information
        /// </summary>
        private static readonly IList<TaskEntry> TaskInformation = GetTaskInformation();

        /// <summary>
        /// Gets the task information.
        /// </summary>
        /// <returns></returns>
        private static IList<TaskEntry> GetTaskInformation()
        {
            // Keeps only the ID and creation name of each registered task; TaskEntry derives the
            // type name from the creation name.
            return new Application().TaskInfos.OfType<TaskInfo>().Select(x => new TaskEntry(x.ID, x.CreationName)).ToList();
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <param name="properties">The properties.</param>
        /// <param name="propertyProvider">The property provider.</param>
        public static void GetProperties(ICarbonPropertySet properties, IDTSPropertiesProvider propertyProvider)
        {
            // Each property is handled in its own call, so a property that throws is skipped
            // without stopping the rest.
            propertyProvider.Properties.OfType<DtsProperty>().Each(x => GetProperty(properties, propertyProvider, x));
        }

        /// <summary>
        /// Gets the property.
        /// </summary>
        /// <param name="properties">The properties.</param>
        /// <param name="propertyProvider">The property provider.</param>
        /// <param name="x">The DTS property.</param>
        [Localizable(false)]
        private static void GetProperty(ICarbonPropertySet properties, IDTSPropertiesProvider propertyProvider, DtsProperty x)
        {
            try
            {
                // Properties that cannot be read (Get is false) are left out.
                if (!x.Get)
                {
                    return;
                }

                var value = x.GetValue(propertyProvider);
                CarbonProperty property = new CarbonProperty(x.Name, x.Type, value?.ToString());

                // A COM-wrapped collection converts to the bare runtime type name, which carries
                // no usable text, so it is dropped. The IEnumerable test comes first, so a null
                // value never reaches the Equals call.
                if (value is IEnumerable && property.Value.Equals("System.__ComObject", StringComparison.OrdinalIgnoreCase))
                {
                    return;
                }

                properties.Set(property);
            }
            catch (ArgumentException)                               // workaround for a known SSIS issue: properties that cannot be read are skipped
            {
                return;
            }
            catch (DtsTaskException)                                // workaround for a known SSIS issue: properties that cannot be read are skipped
            {
                return;
            }
        }

        /// <summary>
        /// Creates the carbon object for the specified object.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="daoObject">The DAO object.</param>
        /// <returns></returns>
        public static ICarbonObject CreateCarbonObject<T>(T daoObject) where T : class, IDTSName
        {
            // Uses the object's own Name as the node name.
            return CreateCarbonObject(daoObject, dao => dao.Name);
        }

        /// <summary>
        /// Creates the carbon object for the specified object.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="daoObject">The DAO object.</param>
        /// <param name="nameProvider">The name provider.</param>
        /// <returns></returns>
        public static ICarbonObject CreateCarbonObject<T>(T daoObject, Func<T, string> nameProvider) where T : class, IDTSName
        {
            // Returns null for a null input; AddChildren treats a null converter result as an item
            // to leave out.
            if (daoObject == null)
            {
                return null;
            }

            CarbonObject carbonObject = new CarbonObject(nameProvider(daoObject), GetType(daoObject));

            var propertiesProvider = daoObject as IDTSPropertiesProvider;
            if (propertiesProvider != null)
            {
                GetProperties(carbonObject.Properties, propertiesProvider);
            }

            // The package path is stored as RefId after the DTS properties have been copied.
            var packagePath = daoObject as IDTSPackagePath;
            if (packagePath != null)
            {
                carbonObject.Properties.Set("RefId", packagePath.GetPackagePath());
            }

            return carbonObject;
        }

        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="daoObject">The dao object.</param>
        /// <returns></returns>
        private static string GetType<T>(T daoObject) where T : class, IDTSName
        {
            // For a task host, the catalog is searched case-insensitively for its CreationName,
            // matched against either an entry's creation name or its ID, and the first match wins.
            // If there is no match or the type name is empty, the inner task's CLR type is used.
            // Any other object uses its own CLR type name.
            var task = daoObject as TaskHost;
            if (task != null)
            {
                var t = TaskInformation.FirstOrDefault(item => item.IsMatch(task.CreationName));
                if (!string.IsNullOrEmpty(t?.TypeName))
                {
                    return t.TypeName;
                }

                return task.InnerObject.GetType().FullName;
            }

            return daoObject.GetType().FullName;
        }

        /// <summary>
        /// Creates the object tree for the specified collection.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="collection">The collection.</param>
        /// <param name="name">The name.</param>
        /// <param name="converter">The converter.</param>
        /// <param name="uniqueExtensionProvider">The unique extension provider.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <returns></returns>
        public static ICarbonObject CreateObjectTree<T>(IEnumerable collection, [Localizable(false)] string name, Func<T, ICarbonObject> converter, Func<T, string> uniqueExtensionProvider, IFilterProvider filterProvider)
        {
            if (collection == null)
            {
                return null;
            }

            Type type = collection.GetType();

            // The filter is checked against the collection's type name; if it is excluded, the
            // whole subtree is skipped and null is returned.
            if (filterProvider != null)
            {
                if (!filterProvider.ShouldIncludeObject(type.FullName))
                {
                    return null;
                }
            }

            CarbonObject root = new CarbonObject(name, type);
            AddChildren(collection, root, converter, uniqueExtensionProvider, filterProvider);
            
            return root;
        }

        /// <summary>
        /// Adapts a single-argument converter to the indexed overload by ignoring the index.
        /// </summary>
        public static void AddChildren<T>(IEnumerable collection, ICarbonObject parent, Func<T, ICarbonObject> converter, Func<T, string> uniqueExtensionProvider, IFilterProvider filterProvider)
        {
            AddChildren(collection, parent, (item, i) => converter(item), uniqueExtensionProvider, filterProvider);
        }

        /// <summary>
        /// Adds the children.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="collection">The collection.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="converter">The converter.</param>
        /// <param name="uniqueExtensionProvider">The unique extension provider.</param>
        /// <param name="filterProvider">The filter provider.</param>
        public static void AddChildren<T>(IEnumerable collection, ICarbonObject parent, Func<T, int, ICarbonObject> converter, Func<T, string> uniqueExtensionProvider, IFilterProvider filterProvider)
        {
            // Items that are not of type T, or are null, are dropped, and the filter is then
            // applied to each item's runtime type name. The index passed to the converter counts
            // only the items that passed. Null results are removed, and ToList makes each
            // converter call happen exactly once.
            var items = collection.OfType<T>().Where(x => x != null && (filterProvider == null || filterProvider.ShouldIncludeObject(x.GetType().FullName))).Select((item, i) => new Tuple<T, ICarbonObject>(item, converter(item, i))).Where(x => x.Item2 != null).ToList();

            // names holds every name seen; duplicates holds names seen more than once. Example: A,
            // B, A gives duplicates {A}, so both A items are renamed, including the first one, and
            // B is left as it is.
            HashSet<string> names = new HashSet<string>();
            HashSet<string> duplicates = new HashSet<string>();
            foreach (string name in items.Select(x => x.Item2.ObjectName))
            {
                if (names.Contains(name))
                {
                    duplicates.Add(name);
                }
                else
                {
                    names.Add(name);
                }
            }

            if (duplicates.Any())
            {
                foreach (Tuple<T, ICarbonObject> item in items.Where(x => duplicates.Contains(x.Item2.ObjectName)))
                {
                    // The suffix comes from the original item, so names end up distinct only if
                    // the provider returns different extensions for the colliding items.
                    item.Item2.UniqueifyName(uniqueExtensionProvider(item.Item1));
                }
            }

            // Children are attached in collection order, after all renaming is done.
            items.Each(x => parent.Add(x.Item2));
        }

        internal static void LoadDesignTimeProperties(ICarbonObject parent)
        {
            if (parent == null)
            {
                return;
            }

            ICarbonProperty designTimeProperties = null;
            // Returns without change if the property is absent, null, or has a null value.
            if (parent.Properties.TryGetProperty("DesignTimeProperties", out designTimeProperties))
            {
                if (designTimeProperties == null)
                {
                    return;
                }

                if (designTimeProperties.Value == null)
                {
                    return;
                }
                using (StringReader reader = new StringReader(designTimeProperties.Value))
                {
                    // DTDs are prohibited while parsing. Only direct children of the root whose
                    // local name is PrecedenceConstraint, in any case, are processed, and each
                    // element's namespace chooses its converter.
                    foreach (var element in XDocument.Load(XmlReader.Create(reader, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit })).Root.Elements().Where(x => x.Name.LocalName.ToUpperInvariant() == "PRECEDENCECONSTRAINT"))
                    {
                        ICarbonObject designTimeProperty = ConverterRegistry.GetConverter(element.Name.NamespaceName)(element);
                        if (designTimeProperty == null)
                        {
                            continue;
                        }

                        // Selects the child under PrecendenceConstraints whose ID equals the
                        // element's design-time-name value.
                        string path = string.Format("PrecendenceConstraints/[@ID == \"{0}\"]", designTimeProperty.Properties.GetProperty("design-time-name").Value);
                       
                        ICarbonProperty elementValue = null;
                        // The ?? false covers a missing ShowAnnotation child; elementValue is read
                        // only when both the child and its ElementValue property exist.
                        if (designTimeProperty.GetObjectByPath("ShowAnnotation")?.Properties.TryGetProperty("ElementValue", out elementValue) ?? false)
                        {
                            
                            // If no constraint matches the path, nothing is set; the annotation is
                            // always stored as a string.
                            parent.GetObjectByPath(path)?.Properties.Set(new CarbonProperty("ShowAnnotation", typeof (string), elementValue.Value));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Holds one registered task's ID and creation name, plus the type name derived from the
        /// creation name at construction.
        /// </summary>
        private class TaskEntry
        {
            private readonly string typeName;
            private readonly string creationName;
            private readonly string id;

            public TaskEntry(string id, string creationName)
            {
                this.id = id;
                this.creationName = creationName;
                this.typeName = GetTypeName(creationName);
            }

            public string TypeName
            {
                get
                {
                    return typeName;
                }
            }

            public bool IsMatch(string creationName)
            {
                // A lookup key can match either the creation name or the ID, both compared
                // ignoring case.
                return string.Equals(this.creationName, creationName, StringComparison.OrdinalIgnoreCase) || string.Equals(id, creationName, StringComparison.OrdinalIgnoreCase);
            }

            /// <summary>
            /// Reduces a creation name to a type name. Example: "Ns.MyTask, Asm, Version=1.0"
            /// becomes "Ns.MyTask", the text before the first ", ".
            /// </summary>
            private static string GetTypeName(string text)
            {
                if (string.IsNullOrEmpty(text))
                {
                    return text;
                }

                int commaIndex = text.IndexOf(", ", StringComparison.Ordinal);
                if (commaIndex > 0)
                {
                    return text.Substring(0, commaIndex);
                }

                // With no comma, a trailing all-digit segment is removed: "Ns.MyTask.2" becomes
                // "Ns.MyTask". "Ns.MyTask" is left unchanged because "MyTask" is not numeric. A
                // trailing dot is also removed, because All over an empty range is true.
                int dotIndex = text.LastIndexOf('.');
                if (dotIndex > 0)
                {
                    if (dotIndex < text.Length)
                    {
                        int start = dotIndex + 1;
                        if (Enumerable.Range(start, text.Length - start).Select(i => text[i]).All(char.IsNumber))
                        {
                            return text.Substring(0, dotIndex);
                        }
                    }
                }

                return text;
            }
        }
    }
}
