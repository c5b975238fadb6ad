/*
 * Builds a Liquid-style template for delimited text from an SSIS component's inputs. The main
 * input becomes one line of column placeholders, and each mapped child input becomes a for loop.
 * Delimiter and qualifier strings come from the options dictionary, and the field defaults apply
 * when a key is absent. GenerateTemplate finds the metadata input whose name matches the main
 * input and passes it to WriteInput, which recurses through the parent-child mappings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public class DelimitedTemplateGenerator : ITemplateGenerator
    {
        /// <summary>
        /// These defaults apply when the options lack ColumnDelimiter, ChildRowDelimiter or
        /// TextQualifier. Any key that is present replaces its default via Convert.ToString.
        /// </summary>
        private string _columnDelimiter = "|";
        private string _childRowDelimiter = "^";
        private string _textQualifer = "\"";

        public DelimitedTemplateGenerator(Dictionary<string, object> options)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }

            if (options.ContainsKey("ColumnDelimiter"))
            {
                _columnDelimiter = Convert.ToString(options["ColumnDelimiter"]);
            }

            if (options.ContainsKey("ChildRowDelimiter"))
            {
                _childRowDelimiter = Convert.ToString(options["ChildRowDelimiter"]);
            }

            if (options.ContainsKey("TextQualifier"))
            {
                _textQualifer = Convert.ToString(options["TextQualifier"]);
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

            // The name match is exact and case-sensitive. If no metadata input has the main
            // input's name, the result is an empty string rather than an exception.
            var mainDtsInput = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mainInput.Name);
            if (mainDtsInput == null)
            {
                return string.Empty;
            }
            var sb = new StringBuilder(1000);

            sb.Append(WriteInput(metaData, mainDtsInput, mappings, isChild: false));

            return sb.ToString();
        }

        private string WriteInput(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
        {
            var sb = new StringBuilder(1000);
            
            var rowName = string.Empty;
            if (isChild)
            {
                // A child row starts with the child row delimiter. Its columns are addressed
                // through the loop variable named by the caller's for tag, so input Order becomes
                // orderrow.
                sb.AppendFormat("{0}", _childRowDelimiter);
                rowName = string.Format("{0}row", mainInput.Name.ToLower());
            }
            else
            {
                rowName = mainInput.Name.ToLower();
            }

            int count = 0;
            foreach (IDTSInputColumn100 inputCol in mainInput.InputColumnCollection)
            {
                if (count > 0)
                {
                    sb.AppendFormat("{0}", _columnDelimiter);
                }

                if (UseTextQualifer(inputCol.DataType))
                {
                    // Each doubled brace pair in the format collapses to one literal pair. With a
                    // double-quote qualifier, column Name of input Customer yields "{{
                    // customer.Name }}".
                    sb.AppendFormat("{2}{{{{ {0}.{1} }}}}{2}", rowName, inputCol.Name, _textQualifer);
                }
                else
                {
                    sb.AppendFormat("{{{{ {0}.{1} }}}}",rowName, inputCol.Name);
                }
                count++;
            }

            // write related rows
            foreach (var relatedInput in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                // Children are mappings whose Parent.Name equals this input's name, resolved to
                // the metadata input whose name equals ChildName. Mappings naming no such input
                // are skipped, and each child found recurses with isChild true.
                sb.Append("\n{% comment %}Typically delimited files with child elements are seperated with a seperate delimeter. Here we delimit each child row with a \"^\"{% endcomment %}\n");
                sb.AppendFormat("{{% for {0}row in {0}.Rows -%}} ", relatedInput.Name.ToLower());
                sb.Append(WriteInput(metaData, relatedInput, mappings, isChild: true));
                sb.Append("{% endfor -%}");
            }
            
            // Every level ends with a newline. A Customer input with an int Id, a string Name and
            // no children renders as {{ customer.Id }}|"{{ customer.Name }}" followed by a line
            // break.
            sb.Append("\n");

            return sb.ToString();
        }

        /// <summary>
        /// Only the four string and text types get the qualifier; numbers, dates and all other
        /// types are written bare.
        /// </summary>
        private bool UseTextQualifer(DataType dataType)
        {
            return dataType == DataType.DT_STR || dataType == DataType.DT_WSTR || dataType == DataType.DT_TEXT ||
                     dataType == DataType.DT_NTEXT;
        }

    }
}
