/*
 * Builds a Liquid-style JSON template from an SSIS component's inputs. The result is one object
 * keyed by the main input's name, whose properties are column placeholders. Child inputs become
 * arrays filled by for loops. GenerateTemplate wraps the output of the recursive WriteInput in an
 * outer object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public class JsonTemplateGenerator : ITemplateGenerator
    {
        /// <summary>
        /// The options are only checked for null; no keys are read from them.
        /// </summary>
        public JsonTemplateGenerator(Dictionary<string, object> options)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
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

            var mainDtsInput = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mainInput.Name);
            if (mainDtsInput == null)
            {
                return string.Empty;
            }
            var sb = new StringBuilder(1000);

            // For input Customer the output starts with {, then "Customer": on its own line,
            // followed by the object built by WriteInput.
            sb.AppendFormat("{{\n\"{0}\":\n", mainInput.Name);
            sb.Append(WriteInput(metaData, mainDtsInput, mappings, isChild: false));
            sb.Append("\n}");

            return sb.ToString();
        }

        private string WriteInput(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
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
            int count = 0;
            sb.Append("{\n");
            foreach (IDTSInputColumn100 inputCol in mainInput.InputColumnCollection)
            {
                if (count > 0)
                {
                    sb.Append(",\n");
                }

                // Every value is quoted as a string whatever the column's data type, so an integer
                // Id of input Customer becomes "Id":"{{ customer.Id }}".
                sb.AppendFormat("\t\"{0}\":\"{{{{ {2}.{1} }}}}\"", inputCol.Name, inputCol.Name, rowName);
                count++;
            }

            // write related rows
            foreach (var relatedInput in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                // The leading comma separates the array from the preceding column properties. The
                // array key keeps the child input's original-case name, while the loop variable
                // uses the lowercased name plus row.
                sb.AppendFormat("\n,\n\"{0}\": [\n", relatedInput.Name);
                sb.AppendFormat("{{% for {0}row in {0}.Rows -%}}\n", relatedInput.Name.ToLower());
                // Liquid's forloop.index starts at 1, so a comma is emitted before each object
                // except the first.
                sb.Append("{% if forloop.index > 1%},{% endif %} {% comment %} add comma between objects - this comment tag can be removed from template {% endcomment %}");
                sb.Append(WriteInput(metaData, relatedInput, mappings, isChild: true));
                sb.Append("\n{% endfor -%}\n");
                sb.Append("]\n");
            }

            sb.Append("\n}\n");

            return sb.ToString();
        }
    }
}
