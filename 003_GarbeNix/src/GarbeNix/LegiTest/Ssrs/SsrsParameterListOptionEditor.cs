/*
 * Converts a list of SSRS report parameters to and from an XML string rooted at a Parameters
 * element, and shows their names as a comma-separated summary. Deserialize rebuilds one parameter
 * per child element, while ShowEditor returns an invalid result instead of opening an editor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.UI.Sql.Properties;
using System.Xml.Linq;

namespace GarbeNix.LegiTest.Ssrs
{
    internal class SsrsParameterListOptionEditor : IComposedOptionEditor<IList<SsrsReportParameter>>
    {
        const string ParametersElementName = "Parameters";

        public SsrsParameterListOptionEditor()
        {
        }

        public string Serialize(IList<SsrsReportParameter> value)
        {
            return new XElement(value.ToXElement(ParametersElementName)).ToString();
        }

        public IList<SsrsReportParameter> Deserialize(string value)
        {
            var parameters = new List<SsrsReportParameter>();

            XElement root = XElement.Parse(value);
            // Only a root named Parameters is accepted; any other root throws ArgumentException
            // naming the value argument.
            if(root.Name.ToString() != ParametersElementName)
            {
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.InvariantCulture, "The XML did not contain the expected {0} element", ParametersElementName), "value");
            }

            // Each direct child becomes one parameter in document order, so an empty Parameters
            // element yields an empty list.
            root.Elements().Each(element => parameters.Add(new SsrsReportParameter(element)));

            return parameters;
        }

        public ComposedEditorResult<IList<SsrsReportParameter>> ShowEditor(IList<SsrsReportParameter> value, IntPtr owner)
        {
            return ComposedEditorResult<IList<SsrsReportParameter>>.Invalid("Cannot show an editor for this element.");
        }

        public string GetShownValue(IList<SsrsReportParameter> value)
        {
            if (value == null) throw new ArgumentNullException("value");

            if (value.Count <= 0)
                return Strings.Editor_None_Selected;

            // Names join in list order, so A and B give "A, B"; the Count check above keeps
            // Aggregate from throwing on an empty list.
            return value.Select(parameter => parameter.Name).Aggregate((first, second) => first + ", " + second);
        }
    }
}
