/*
 * Builds a Liquid-style XML template from an SSIS component's inputs. Each input becomes an
 * element named after it, with its columns written either as child elements or as attributes. Each
 * mapped child input is nested inside its parent's element within a for loop. The only option read
 * is UseAttributesForColumns, and it applies at every level.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public class XmlTemplateGenerator : ITemplateGenerator
    {
        /// <summary>
        /// The flag stays false when the options lack UseAttributesForColumns. Otherwise
        /// Convert.ToBoolean turns the value, such as true or "True", into the flag.
        /// </summary>
        private readonly bool _useAttributedForColumns;

        public XmlTemplateGenerator(Dictionary<string, object> options)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            if (options.ContainsKey("UseAttributesForColumns"))
            {
                _useAttributedForColumns = Convert.ToBoolean(options["UseAttributesForColumns"]);
            }
        }

        public string GenerateTemplate(IDTSComponentMetaData100 metaData, Input mainInput, List<InputMapping> mappings)
        {
            if (metaData == null)
            {
                throw new ArgumentNullException("metaData");
            }

            if (mappings == null)
            {
                throw new ArgumentNullException("mappings");
            }

            // The match is exact and case-sensitive; no matching metadata input yields an empty
            // string.
            var mainDtsInput = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mainInput.Name);
            if (mainDtsInput == null)
            {
                return string.Empty;
            }

            var sb = new StringBuilder(1000);

            sb.Append(WriteInputToXml(metaData, mainDtsInput, mappings, isChild: false));

            return sb.ToString();
        }

        private string WriteInputToXml(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
        {
            var rowName = string.Empty;
            if (isChild)
            {
                rowName = string.Format("{0}row", mainInput.Name.ToLower());
            }
            else
            {
                rowName = mainInput.Name.ToLower();
            }
            
            var sb = new StringBuilder(1000);
            if (_useAttributedForColumns)
            {
                // The tag is left open here so the column attributes can follow; it is closed with
                // > after the column loop.
                sb.AppendFormat("<{0} ", mainInput.Name);                
            }
            else
            {
                sb.AppendFormat("<{0}>\n", mainInput.Name);
            }


            foreach (IDTSInputColumn100 inputCol in mainInput.InputColumnCollection)
            {
                // In attribute mode, column Id of input Customer becomes a new line holding Id="{{
                // customer.Id }}". In element mode it becomes a tab, then <Id>{{ customer.Id
                // }}</Id>, then a newline.
                if (_useAttributedForColumns)
                {
                    sb.AppendFormat(" \n{0}=\"{{{{ {2}.{1} }}}}\"", inputCol.Name, inputCol.Name, rowName);
                }
                else
                {
                    sb.AppendFormat("\t<{0}>{{{{ {2}.{1} }}}}</{0}>\n", inputCol.Name, inputCol.Name, rowName);
                }
            }

            if (_useAttributedForColumns)
            {
                sb.Append(">\n");
            }

            // write related rows
            foreach (var relatedInput in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                // Child elements are written after the columns and before the closing tag, so they
                // nest inside the parent. The loop variable is the lowercased child name plus row,
                // which the recursive call uses as its placeholder prefix.
                sb.AppendFormat("{{% for {0}row in {0}.Rows -%}}\n",relatedInput.Name.ToLower());
                sb.Append(WriteInputToXml(metaData, relatedInput, mappings, isChild: true));
                sb.Append("{% endfor -%}\n");
            }

            sb.AppendFormat("</{0}>\n", mainInput.Name);

            return sb.ToString();
        }
    }
}
