/*
 * Builds a Liquid-style JSON template from the columns of an SSIS input and, recursively, from the
 * inputs mapped beneath it as children. GenerateTemplate finds the metadata input whose name
 * matches the main input and wraps WriteInput's text in an outer object keyed by that name.
 * WriteInput writes one string property per column holding a placeholder, then adds an array for
 * each child mapping, filled by a for loop over the child's rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GarbeNix.TaskFactory.Models;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;


namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public class JsonTemplateGenerator : ITemplateGenerator
    {
        public JsonTemplateGenerator(Dictionary<string, object> options)
        {
            if (options == null)
                throw new ArgumentNullException("options");
        }

        public string GenerateTemplate(IDTSComponentMetaData100 metaData, Input mainInput, List<InputMapping> mappings)
        {
            if (metaData == null)
                throw new ArgumentNullException("metaData");

            if (mappings == null)
                throw new ArgumentNullException("mappings");

            // Returns an empty template when no metadata input carries mainInput's name.
            var input = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x=>x.Name==mainInput.Name);
            if (input == null)
                return string.Empty;

            var sb = new StringBuilder(1000);
            {
                sb.AppendFormat("{{\n\"{0}\":\n", mainInput.Name);
                sb.Append(WriteInput(metaData, input, mappings, false));
                sb.Append("\n}");
            }

            return sb.ToString();
        }

        private string WriteInput(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
        {
            // Top-level placeholders use the lowercased input name, e.g. orders. A child row uses
            // the loop variable from the for tag its caller writes, e.g. itemsrow for input Items.
            var parentName = string.Empty;
            if (isChild)
                parentName = string.Format("{0}row", mainInput.Name.ToLower());
            else
                parentName = mainInput.Name.ToLower();

            var sb = new StringBuilder(1000);

            var i = 0;
            sb.Append("{\n");

            foreach (IDTSInputColumn100 col in mainInput.InputColumnCollection)
            {
                if(i>0)
                    sb.Append(",\n");

                // Doubled braces escape to a literal {{ }}, so column Id under Orders yields
                // "Id":"{{ orders.Id }}".
                sb.AppendFormat("\t\"{0}\":\"{{{{ {2}.{1} }}}}\"", col.Name, col.Name,parentName);
                i++;
            }
            
            foreach (IDTSInput100 input in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                sb.AppendFormat("\n,\n\"{0}\": [\n",
                    input.Name);
                sb.AppendFormat("{{% for {0}row in {0}.Rows -%}}\n",input.Name.ToLower());
                // Puts a comma before each row object after the first, so array elements are
                // separated when the template is rendered.
                sb.Append("{% if forloop.index > 1%},{% endif %} {% comment %} add comma between objects - this comment tag can be removed from template {% endcomment %}");
                sb.Append(WriteInput(metaData, input, mappings, true));
                sb.Append("\n{% endfor -%}\n");
                sb.Append("]\n");
            }
            sb.Append("\n}\n");

            return sb.ToString();
        }
    }
}
