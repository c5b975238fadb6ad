using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Xml.Linq;

namespace GarbeNix.Common.Parameterization
{
    /// <summary>
    /// Parameters keyed by the name of the property they stand for, read from
    /// &lt;parameterSet uniqueId="..."&gt;&lt;parameter name="..." value="..." /&gt;&lt;/parameterSet&gt;.
    /// </summary>
    public class ParameterSet : IParameterSet
    {
        private readonly Dictionary<string, Parameter> _parameters = new Dictionary<string, Parameter>(StringComparer.OrdinalIgnoreCase);

        public Guid? UniqueId { get; private set; }

        public IEnumerable<IParameter> Parameters
        {
            get { return _parameters.Values.Cast<IParameter>().ToList(); }
        }

        public T GetTypedParameter<T>(Expression<Func<T>> property, T defaultValue)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            var member = property.Body as MemberExpression;
            if (member == null)
            {
                throw new ArgumentException("The expression must name a property or field.", "property");
            }

            Parameter parameter;
            if (!_parameters.TryGetValue(member.Member.Name, out parameter) || parameter.Value == null)
            {
                return defaultValue;
            }

            return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFromInvariantString(parameter.Value);
        }

        public void MergeFrom(IParameterSet other, bool overwrite)
        {
            if (other == null)
            {
                throw new ArgumentNullException("other");
            }

            foreach (var parameter in other.Parameters)
            {
                if (overwrite || !_parameters.ContainsKey(parameter.Name))
                {
                    _parameters[parameter.Name] = new Parameter(parameter.Name, parameter.Value);
                }
            }
        }

        public XElement ToXElement()
        {
            var element = new XElement("parameterSet");
            if (UniqueId.HasValue)
            {
                element.SetAttributeValue("uniqueId", UniqueId.Value.ToString());
            }

            foreach (var parameter in _parameters.Values)
            {
                element.Add(new XElement("parameter", new XAttribute("name", parameter.Name), new XAttribute("value", parameter.Value ?? string.Empty)));
            }

            return element;
        }

        /// <exception cref="InvalidDataException">The element is not a parameter set.</exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            if (element.Name.LocalName != "parameterSet")
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Expected a parameterSet element, found {0}.", element.Name.LocalName));
            }

            var id = (string)element.Attribute("uniqueId");
            Guid parsed;
            if (id == null)
            {
                UniqueId = null;
            }
            else if (Guid.TryParse(id, out parsed))
            {
                UniqueId = parsed;
            }
            else
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "The uniqueId '{0}' is not a GUID.", id));
            }

            _parameters.Clear();
            foreach (var parameterElement in element.Elements("parameter"))
            {
                var name = (string)parameterElement.Attribute("name");
                if (string.IsNullOrEmpty(name))
                {
                    throw new InvalidDataException("A parameter has no name.");
                }

                _parameters[name] = new Parameter(name, (string)parameterElement.Attribute("value"));
            }
        }

        private sealed class Parameter : IParameter
        {
            public Parameter(string name, string value)
            {
                Name = name;
                Value = value;
            }

            public string Name { get; private set; }

            public string Value { get; private set; }

            public override string ToString()
            {
                return Name;
            }
        }
    }
}
