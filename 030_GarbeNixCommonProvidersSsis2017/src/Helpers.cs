/*
 * Turns SSIS runtime objects into CarbonObject trees. GetDtsNameObject names each object, resolves
 * its type name through a task catalogue built once from the installed tasks, copies its readable
 * properties and adds a RefId where a package path exists. CreateWithChildren and AddChildren
 * convert whole collections: they filter items by runtime type name, drop items that convert to
 * null and rename clashing names before attaching. LoadDesignTimeProperties runs afterwards on a
 * built parent and copies ShowAnnotation values from its DesignTimeProperties XML onto child
 * objects already in the tree.
 */
#region usings

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;

#endregion

namespace GarbeNix.Common.Providers.Ssis2017
{
    internal static class Helpers
    {
        /// <summary>
        /// Built on first use of Helpers by creating an Application; an exception thrown there
        /// surfaces as a TypeInitializationException.
        /// </summary>
        static readonly IList<TaskItem> TaskItems = PopulateTasks();

        static IList<TaskItem> PopulateTasks()
        {
            return new Application()
                .TaskInfos
                .OfType<TaskInfo>()
                .Select(taskInfo => new TaskItem(taskInfo.ID, taskInfo.CreationName))
                .ToList();
        }

        public static void GetProperties(ICarbonPropertySet properties, IDTSPropertiesProvider propertyProvider)
        {
            // Each property is read on its own, and a failure in one is swallowed inside
            // GetProperty, so the rest are still copied.
            propertyProvider
                .Properties
                .OfType<DtsProperty>()
                .Each(x => GetProperty(properties, propertyProvider, x));
        }

        [Localizable(false)]
        static void GetProperty(ICarbonPropertySet properties, IDTSPropertiesProvider propertyProvider, DtsProperty x)
        {
            try
            {
                // Properties that cannot be read are skipped rather than recorded as empty.
                if (!x.Get) return;

                var value = x.GetValue(propertyProvider);

                var property = new CarbonProperty(x.Name, x.Type, value != null ? value.ToString() : null);

                // A null value never reaches the string check, because a null is not IEnumerable.
                // COM collections whose text is only the wrapper type name are left out, since
                // that text carries no data.
                if (value is IEnumerable && property.Value.Equals("System.__ComObject", StringComparison.OrdinalIgnoreCase))
                    return;

                properties.Set(property);
            }
            catch (ArgumentException)
            {
                // ignore
            }
            catch (DtsTaskException)
            {
                // ignore
            }
        }

        public static ICarbonObject GetDtsNameObject<T>(this T @object) where T : class, IDTSName
        {
            // Uses the object's Name as the Carbon object name; the other overload lets callers
            // pick a different name.
            return GetDtsNameObject(@object, x => x.Name);
        }

        public static ICarbonObject GetDtsNameObject<T>(this T @object, Func<T, string> nameSelector) where T : class, IDTSName
        {
            if (@object == null) return null;

            var obj = new CarbonObject(nameSelector(@object), GetObjectType(@object));

            var propertyProvider = @object as IDTSPropertiesProvider;

            if (propertyProvider != null)
                GetProperties(obj.Properties, propertyProvider);

            // Only objects that expose a package path get a RefId property.
            var packagePath = @object as IDTSPackagePath;

            if (packagePath != null)
                obj.Properties.Set("RefId", packagePath.GetPackagePath());

            return obj;
        }

        /// <summary>
        /// For a TaskHost, the creation name is matched against the catalogue by creation name or
        /// ID, and the shortened name is used. If nothing matches, or the name is empty, the
        /// wrapped inner object's runtime type is used instead. Any other object uses its own
        /// runtime type.
        /// </summary>
        static string GetObjectType<T>(T @object) where T : class, IDTSName
        {
            var task = @object as TaskHost;

            if (task != null)
            {
                var match = TaskItems.FirstOrDefault(item => item.IsMatch(task.CreationName));

                if (!string.IsNullOrEmpty(match?.TypeName))
                    return match.TypeName;

                return task.InnerObject.GetType().FullName;
            }

            return @object.GetType().FullName;
        }

        public static ICarbonObject CreateWithChildren<T>(this IEnumerable collection,
                                                        [Localizable(false)] string parentObjectName,
                                                        Func<T, ICarbonObject> converter,
                                                        Func<T, string> uniqueExtensionProvider,
                                                        IFilterProvider filterProvider)
        {
            // A null collection, or a collection type the filter rejects, yields null, and the
            // caller gets no parent at all.
            if (collection == null) return null;

            var objectType = collection.GetType();

            if (filterProvider != null && !filterProvider.ShouldIncludeObject(objectType.FullName)) return null;

            var obj = new CarbonObject(parentObjectName, objectType);

            AddChildren(collection, obj, converter, uniqueExtensionProvider, filterProvider);

            return obj;
        }

        public static void AddChildren<T>(this IEnumerable collection,
                                        ICarbonObject parent,
                                        Func<T, ICarbonObject> converter,
                                        Func<T, string> uniqueExtensionProvider,
                                        IFilterProvider filterProvider)
        {
            // Adapts the one-argument converter by discarding the index.
            AddChildren(collection, parent, (obj, i) => converter(obj), uniqueExtensionProvider, filterProvider);
        }

        public static void AddChildren<T>(this IEnumerable collection,
                                        ICarbonObject parent,
                                        Func<T, int, ICarbonObject> converter,
                                        Func<T, string> uniqueExtensionProvider,
                                        IFilterProvider filterProvider)
        {
            var objects = collection.OfType<T>().ToList();

            var objectNames = new HashSet<string>();
            var duplicatedNames = new HashSet<string>();

            // The index passed to the converter counts only items that pass the null and filter
            // check, because Select follows the first Where. Items the converter turns into null
            // are dropped afterwards.
            var tuples = objects
                .Where(x => x != null && (filterProvider == null || filterProvider.ShouldIncludeObject(x.GetType().FullName)))
                .Select((x, i) => new Tuple<T, ICarbonObject>(x, converter(x, i)))
                .Where(x => x.Item2 != null)
                .ToList();

            // Collects every name that occurs more than once. For example, the names A, B, A give
            // the duplicate set {A}.
            foreach (var objectName in tuples.Select(x => x.Item2.ObjectName))
            {
                if (objectNames.Contains(objectName)) duplicatedNames.Add(objectName);
                else objectNames.Add(objectName);
            }

            if (duplicatedNames.Any())
            {
                // Every holder of a duplicated name is renamed, the first occurrence included. In
                // the A, B, A case both A objects get a suffix from uniqueExtensionProvider for
                // their source item, and B keeps its name.
                foreach (var item in tuples.Where(tuple => duplicatedNames.Contains(tuple.Item2.ObjectName)))
                {
                    item.Item2.UniqueifyName(uniqueExtensionProvider(item.Item1));
                }
            }

            // Children are attached in the collection's order, after renaming, so the parent never
            // receives clashing names.
            tuples.Each(x => parent.Add(x.Item2));
        }
        /// <summary>
        /// Does nothing without a parent, a DesignTimeProperties property or a value. Malformed XML
        /// in that value is not caught and throws from XDocument.Load.
        /// </summary>
        internal static void LoadDesignTimeProperties(ICarbonObject parent)
        {
            if (parent is null) return;


            if (parent.Properties.TryGetProperty("DesignTimeProperties", out var dtp))
            {
                if (dtp is null || dtp.Value is null) return;

                using (var sr = new StringReader(dtp.Value))
                {
                    // Only direct children of the root named PrecedenceConstraint count, matched
                    // on local name without case, in any namespace.
                    var constraints = XDocument.Load(sr).Root.Elements()
                        .Where(x => string.Equals(x.Name.LocalName, "PrecedenceConstraint", StringComparison.InvariantCultureIgnoreCase));

                    foreach (var constraint in constraints)
                    {
                        // The namespace picks the converter, with a generic XElement conversion
                        // when none is registered.
                        var pc = InnerObjectConverters.GetConverter(constraint.Name.NamespaceName).Invoke(constraint);

                        if (pc is null) continue;
                        // The constraint's design-time-name is used as the ID to find the matching
                        // child under the parent.
                        var path = $@"PrecendenceConstraints/[@ID == ""{pc.Properties.GetProperty("design-time-name").Value}""]";
                        // The value is copied only when the converted constraint has a
                        // ShowAnnotation child with an ElementValue, and the target object exists;
                        // otherwise the constraint is skipped.
                        if (pc.GetObjectByPath("ShowAnnotation")?.Properties.TryGetProperty("ElementValue", out var tmpProp) ?? false)
                            parent.GetObjectByPath(path)?.Properties.Set(new CarbonProperty("ShowAnnotation", typeof(string), tmpProp.Value));
                    }
                }
            }
        }

        /// <summary>
        /// One catalogue entry, keyed by both the task ID and its full creation name.
        /// </summary>
        class TaskItem
        {
            readonly string _creationName;
            readonly string _id;

            public TaskItem(string id, string creationName)
            {
                _id = id;
                _creationName = creationName;
                TypeName = ShortenCreationName(creationName);
            }

            public string TypeName { get; }

            public bool IsMatch(string creationName)
            {
                // A TaskHost creation name may equal either the catalogue creation name or the ID;
                // both compare without case.
                return string.Equals(_creationName, creationName, StringComparison.OrdinalIgnoreCase) ||
                       string.Equals(_id, creationName, StringComparison.OrdinalIgnoreCase);
            }

            static string ShortenCreationName(string name)
            {
                if (string.IsNullOrEmpty(name)) return name;

                // this will shorten "Microsoft.SqlServer.Dts.Tasks.ActiveXScriptTask.ActiveXScriptTask, Microsoft.SqlServer.ActiveXScriptTask, Version=15.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91" to "Microsoft.SqlServer.Dts.Tasks.ActiveXScriptTask.ActiveXScriptTask"

                int index = name.IndexOf(", ", StringComparison.Ordinal);

                // A separator at index 0 is not cut, so such a name falls through to the suffix
                // check.
                if (index > 0)
                    return name.Substring(0, index);

                // this will shorten "Microsoft.SqlServer.Dts.Tasks.ExecutePackageTask.ExecutePackageTask.4" to "Microsoft.SqlServer.Dts.Tasks.ExecutePackageTask.ExecutePackageTask"

                index = name.LastIndexOf('.');

                // LastIndexOf never returns a value at or past Length, so only index > 0 matters.
                // A trailing dot gives an empty suffix, All returns true on it, and "A.B." becomes
                // "A.B".
                if (index > 0 && index < name.Length)
                {
                    int position = index + 1;
                    // For example, "A.B.12" becomes "A.B", but "A.B.1x" is kept whole.
                    // char.IsNumber also accepts non-ASCII numeric characters.
                    bool allNumbers = Enumerable.Range(position, name.Length - position).Select(x => name[x]).All(char.IsNumber);
                    if (allNumbers)
                    {
                        return name.Substring(0, index);
                    }
                }

                return name;
            }
        }
    }
}
