/*
 * Converts Telerik filter descriptors to and from XML and turns them into compiled predicates.
 * GetXDocument puts the descriptor tree under a FilterDescriptors root, together with the target
 * type's name and assembly. GetXElement writes each node recursively and records every node's
 * runtime type and assembly, so GetIFilterDescriptor can recreate the node with Activator and fill
 * in its fields again. GetFilterDescriptorCollection reads the first FilterDescriptor element back
 * and casts the rebuilt root to a CompositeFilterDescriptorCollection. GetFilter, MatchesFilter
 * and Filter build the descriptor's expression over a parameter of T and compile it into a
 * delegate.
 */
namespace GarbeNix.TaskFactory.CompositeFilterExtensions
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Xml.Linq;

    using Telerik.Windows.Data;
    using System.Reflection;

    public static class FilterDescriptorExtensions
    {
        /// <summary>
        /// The Type and TypeAssembly elements are only written out; GetFilterDescriptorCollection
        /// does not read them back and looks only for the FilterDescriptor element.
        /// </summary>
        public static XDocument GetXDocument<T>(this CompositeFilterDescriptorCollection collection)
        {
            return new XDocument(
                new XDeclaration("1.0", null, null),
                new XElement(
                    "FilterDescriptors",
                    new XElement("Type", typeof(T).FullName),
                    new XElement("TypeAssembly", typeof(T).Assembly.GetName().Name),
                    collection.GetXElement()));
        }

        /// <summary>
        /// Returns null for a plain FilterDescriptor whose value is still unset and whose operator
        /// needs a value; composite parents drop such null children, so one incomplete condition is
        /// left out and the rest of the document is still written.
        /// </summary>
        public static XElement GetXElement(this IFilterDescriptor filter)
        {
            var result = new XElement(
                "FilterDescriptor",
                new XAttribute("FilterType", filter.GetType().FullName),
                new XAttribute("FilterTypeAssembly", filter.GetType().Assembly.GetName().Name));

            // This is an exact type match, so a subclass of FilterDescriptor is not handled here.
            // Unless it is also composite, it reaches the NotImplementedException, and so does
            // RegexFilterDescriptor.
            if (filter.GetType() == typeof(FilterDescriptor))
            {
                var descriptor = (FilterDescriptor)filter;
                var op = descriptor.Operator;
                // IsNull, IsNotNull, IsEmpty and IsNotEmpty test the member alone, so they are
                // written even when no value is set.
                if (IsNullOrEmptyOperator(op) == false)
                {
                    // When the Value is unset, the value will be set and remain null.
                    // If the value is null AND the operator requires the value to be set
                    // this descriptor cannot be serialized.
                    if (descriptor.Value == FilterDescriptor.UnsetValue)
                    {
                        return null;
                    }
                }

                result.Add(new XElement("IsCaseSensitive", descriptor.IsCaseSensitive));
                result.Add(new XElement("Member", descriptor.Member));
                // The member type is stored so that the reader can pick a TypeConverter to turn
                // the Value text back into a typed value.
                result.Add(new XElement("MemberType", descriptor.MemberType.FullName));
                result.Add(new XElement("MemberTypeAssembly", descriptor.MemberType.Assembly.GetName().Name));
                result.Add(new XElement("Operator", descriptor.Operator));
                // A null value is written as an empty string, and the reader treats that as no
                // value.
                result.Add(new XElement("Value", Convert.ToString(descriptor.Value)));
            }
            else if (typeof(ICompositeFilterDescriptor).IsAssignableFrom(filter.GetType()))
            {
                var descriptor = (ICompositeFilterDescriptor)filter;
                result.Add(new XElement("LogicalOperator", descriptor.LogicalOperator));
                result.Add(
                    new XElement(
                        "FilterDescriptors",
                        descriptor.FilterDescriptors.Select(x => x.GetXElement()).Where(x => x != null)));
            }
            else
            {
                throw new NotImplementedException();
            }

            return result;
        }

        private static Boolean IsNullOrEmptyOperator(FilterOperator op)
        {
            return op == FilterOperator.IsNull ||
                   op == FilterOperator.IsNotNull ||
                   op == FilterOperator.IsEmpty ||
                   op == FilterOperator.IsNotEmpty;
        }

        public static CompositeFilterDescriptorCollection GetFilterDescriptorCollection(this XDocument document, Boolean ignoreRegEx = false)
        {
            // A missing document, or one with a different root, yields an empty collection instead
            // of an exception.
            if (document == null || document.Root == null || document.Root.Name != "FilterDescriptors")
            {
                return new CompositeFilterDescriptorCollection();
            }

            // Takes the first FilterDescriptor child of the root, which is the element
            // GetXDocument wrote for the collection itself; the cast needs that element to have
            // recorded CompositeFilterDescriptorCollection as its type.
            return (CompositeFilterDescriptorCollection) document.Root.Element("FilterDescriptor").GetIFilterDescriptor(ignoreRegEx);
        }

        public static IFilterDescriptor GetIFilterDescriptor(this XElement element, Boolean ignoreRegEx = false)
        {
            if (element.Name != "FilterDescriptor")
            {
                return null;
            }

            // Looks up the stored type only among assemblies already loaded in the current
            // AppDomain. First throws InvalidOperationException if no assembly has the stored
            // name. GetType returns null for an unknown type name, and the check below catches
            // that.
            var filterType = AppDomain.CurrentDomain.GetAssemblies().First(a => a.GetName().Name == element.Attribute("FilterTypeAssembly").Value).GetType(element.Attribute("FilterType").Value);
            if (filterType == null || !typeof(IFilterDescriptor).IsAssignableFrom(filterType))
            {
                throw new InvalidOperationException(String.Format("'{0}' is not a filter descriptor type.", element.Attribute("FilterType").Value));
            }

            // The stored type needs a public parameterless constructor.
            var result = (IFilterDescriptor)Activator.CreateInstance(filterType);

            if (result is FilterDescriptor)
            {
                // When ignoreRegEx is false, a Contains condition is replaced by a
                // RegexFilterDescriptor whose pattern is the stored Value text. For example, the
                // Value '^A' matches members starting with A and does not look for that literal
                // text. IsCaseSensitive and MemberType are not used in this case.
                if((FilterOperator)Enum.Parse(typeof(FilterOperator), element.Element("Operator").Value) == FilterOperator.Contains && ignoreRegEx == false)
                {
                    return new RegexFilterDescriptor(element.Element("Member").Value, element.Element("Value").Value);
                }

                var filter = (FilterDescriptor)result;
                filter.IsCaseSensitive = Boolean.Parse(element.Element("IsCaseSensitive").Value);
                filter.Member = element.Element("Member").Value;
                var asm = AppDomain.CurrentDomain.GetAssemblies()
                    .First(a => a.GetName().Name == element.Element("MemberTypeAssembly").Value);
                filter.MemberType = asm.GetType(element.Element("MemberType").Value);
                filter.Operator = (FilterOperator)Enum.Parse(typeof(FilterOperator), element.Element("Operator").Value);

                Object value = element.Element("Value").Value;
                

                // An empty Value leaves the new descriptor's Value untouched. Otherwise the
                // TypeConverter of the member type parses the text; for example, '42' with
                // MemberType Int32 becomes the integer 42.
                if (String.IsNullOrEmpty(value.ToString()) == false)
                {
                    var converter = TypeDescriptor.GetConverter(filter.MemberType);
                    filter.Value = converter.ConvertFromString(value.ToString());
                }
            }
            else if (result is ICompositeFilterDescriptor)
            {
                var filter = (ICompositeFilterDescriptor)result;
                filter.LogicalOperator = (FilterCompositionLogicalOperator)Enum.Parse(typeof(FilterCompositionLogicalOperator), element.Element("LogicalOperator").Value);
                // Child elements are rebuilt recursively with the same ignoreRegEx setting.
                filter.FilterDescriptors.AddRange(element.Element("FilterDescriptors").Elements("FilterDescriptor").Select(x => x.GetIFilterDescriptor(ignoreRegEx)));
            }

            return result;
        }

        public static Func<T, Boolean> GetFilter<T>(this IFilterDescriptor filterDescriptor)
        {
            var parameter = Expression.Parameter(typeof(T));
            // The descriptor builds its condition against the parameter expression, and the lambda
            // is compiled into a delegate each time this method is called.
            return Expression.Lambda<Func<T, bool>>(filterDescriptor.CreateFilterExpression(parameter), parameter).Compile();
        }

        public static Boolean MatchesFilter<T>(this T item, IFilterDescriptor filterDescriptor)
        {
            // Builds and compiles the predicate on every call, then applies it to the single item.
            return filterDescriptor.GetFilter<T>()(item);
        }

        public static IEnumerable<T> Filter<T>(this IEnumerable<T> items, IFilterDescriptor filterDescriptor)
        {
            var predicate = filterDescriptor.GetFilter<T>();
            // The filtering is lazy: items are tested only when the result is enumerated, and each
            // one goes through MatchesFilter.
            return items.Where(x => x.MatchesFilter(filterDescriptor));
        }
    }
}
