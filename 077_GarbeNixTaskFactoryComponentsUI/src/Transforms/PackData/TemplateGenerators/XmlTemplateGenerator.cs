/*
 * Builds a Liquid-style XML template for an SSIS input and, recursively, for the child inputs
 * mapped to it. GenerateTemplate looks up the metadata input by name and returns WriteInputToXml's
 * text. Each input becomes an element whose columns appear either as child elements or as
 * attributes, set by an option read once in the constructor. Each child input is written inside a
 * for loop over its rows, nested in the parent element.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public class XmlTemplateGenerator : ITemplateGenerator
    {
        /// <summary>
        /// Stays false unless the options contain the "UseAttributesForColumns" key.
        /// </summary>
        private readonly bool _useAttributedForColumns;
        public XmlTemplateGenerator(Dictionary<string, object> options)
        {
            if (options == null)
                throw new ArgumentNullException("options");

            // A boxed bool and a string such as "True" both convert.
            if (options.ContainsKey("UseAttributesForColumns"))
                _useAttributedForColumns = Convert.ToBoolean(options["UseAttributesForColumns"]);
        }

        public string GenerateTemplate(IDTSComponentMetaData100 metaData, Input mainInput, List<InputMapping> mappings)
        {
            if (metaData == null)
                throw new ArgumentNullException("metaData");

            if(mappings==null)
                throw new ArgumentNullException("mappings");

            var input = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x=>x.Name==mainInput.Name);
            if (input == null)
                return string.Empty;


            var sb = new StringBuilder(1000);
            sb.Append(WriteInputToXml(metaData, input, mappings, false));

            return sb.ToString();
        }

        private string WriteInputToXml(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
        {
            var parentName = string.Empty;
            if (isChild)
                parentName = string.Format("{0}row", mainInput.Name.ToLower());
            else
                 parentName = mainInput.Name.ToLower();
            
            var sb = new StringBuilder(1000);

            
            // In attribute mode the start tag is left open so the column attributes can follow it;
            // the check after the column loop closes it.
            if (_useAttributedForColumns)
                sb.AppendFormat("<{0} ", mainInput.Name);
            else
                sb.AppendFormat("<{0}>\n", mainInput.Name);

            
            foreach (IDTSInputColumn100 col in mainInput.InputColumnCollection)
            {
                if (_useAttributedForColumns)
                {
                    // Column Id under Orders yields a new line holding Id="{{ orders.Id }}". In
                    // element mode it yields <Id>{{ orders.Id }}</Id>.
                    sb.AppendFormat(" \n{0}=\"{{{{ {2}.{1} }}}}\"", col.Name, col.Name, parentName);
                }
                else
                    sb.AppendFormat("\t<{0}>{{{{ {2}.{1} }}}}</{0}>\n", col.Name, col.Name,parentName);
            }
            
            if(_useAttributedForColumns)
                sb.Append(">\n");


            // Children get no wrapping element of their own: each row repeats the child's element
            // directly inside the parent, with placeholders bound to a loop variable such as
            // itemsrow.
            foreach (IDTSInput100 input in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                sb.AppendFormat("{{% for {0}row in {0}.Rows -%}}\n",input.Name.ToLower());                                
                sb.Append(WriteInputToXml(metaData, input, mappings, true));
                sb.Append("{% endfor -%}\n");
            }

            sb.AppendFormat("</{0}>\n", mainInput.Name);

            return sb.ToString();
        }        
    }
}
