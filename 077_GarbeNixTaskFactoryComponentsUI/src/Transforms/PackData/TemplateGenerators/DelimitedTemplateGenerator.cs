/*
 * Builds a Liquid-style text template for a delimited output from SSIS component metadata, with
 * one placeholder per input column. The constructor takes a column delimiter, a child row
 * delimiter and a text qualifier from an options dictionary, keeping "|", "^" and a double quote
 * for any key that is absent. GenerateTemplate finds the main input by name and hands it to
 * WriteInput. WriteInput writes that input's columns and then calls itself for each child input
 * that the mappings link to it, nesting each child inside a for loop over the parent's rows.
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
        private string _columnDelimiter = "|";

        private string _childRowDelimiter = "^";
        
        private string _textQualifer = "\"";

        /// <summary>
        /// Only the three known keys are read and any other keys are ignored; values are turned
        /// into strings with Convert.ToString.
        /// </summary>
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

            // The main input is matched to the metadata by name only, and an input that is not
            // found gives an empty template rather than an error.
            var input = metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(x => x.Name == mainInput.Name);

            if (input == null)
            {
                return string.Empty;
            }

            var returnString = new StringBuilder(1000);
            returnString.Append(WriteInput(metaData, input, mappings, false));

            return returnString.ToString();
        }

        private string WriteInput(IDTSComponentMetaData100 metaData, IDTSInput100 mainInput, List<InputMapping> mappings, bool isChild)
        {
            var name = string.Empty;

            var returnString = new StringBuilder(1000);

            // A child segment begins with the child row delimiter, so each row the loop emits is
            // set apart from the text before it.
            if (isChild)
            {
                returnString.AppendFormat("{0}", _childRowDelimiter);
                // A child's placeholders use "<name>row" so they refer to the loop variable that
                // the caller declares. For example, input "Orders" gives "{{ ordersrow.Id }}"
                // inside "for ordersrow in orders.Rows".
                name = string.Format("{0}row", mainInput.Name.ToLower());
            }
            else
            {
                name = mainInput.Name.ToLower();
            }

            // The counter puts the column delimiter before every column except the first.
            var count = 0;
            foreach (IDTSInputColumn100 inputColumn in mainInput.InputColumnCollection)
            {
                if (count > 0)
                {
                    returnString.AppendFormat("{0}", _columnDelimiter);                    
                }

                if (UseTextQualifer(inputColumn.DataType))
                {
                    // Each doubled brace pair in the format string gives one literal brace. With
                    // qualifier " this writes "{{ customer.Name }}" inside quotes.
                    returnString.AppendFormat("{2}{{{{ {0}.{1} }}}}{2}", name, inputColumn.Name, _textQualifer);
                }
                else
                {
                    returnString.AppendFormat("{{{{ {0}.{1} }}}}", name, inputColumn.Name);
                }

                count++;
            }

            // Each mapping whose parent is this input is resolved to the child input named by
            // ChildName, and names with no matching input are skipped. Each child is handled
            // recursively, so grandchildren nest inside their parent's loop.
            foreach (IDTSInput100 input in mappings.Where(x => x.Parent.Name == mainInput.Name).Select(
                mapping => metaData.InputCollection.OfType<IDTSInput100>().FirstOrDefault(
                    x => x.Name == mapping.ChildName)).Where(input => input != null))
            {
                returnString.Append("\n{% comment %}Typically delimited files with child elements are seperated with a seperate delimeter. Here we delimit each child row with a \"^\"{% endcomment %}\n");
                returnString.AppendFormat("{{% for {0}row in {0}.Rows -%}} ", input.Name.ToLower());
                returnString.Append(WriteInput(metaData, input, mappings, true));
                returnString.Append("{% endfor -%}");
            }

            // Every input's segment, including each child's, ends with a newline.
            returnString.Append("\n");

            return returnString.ToString();
        }

        /// <summary>
        /// Only the four string and text data types get the text qualifier, and numbers, dates and
        /// other types are written without it.
        /// </summary>
        private bool UseTextQualifer(DataType dataType)
        {
            return dataType == DataType.DT_WSTR || dataType == DataType.DT_STR
                 || dataType == DataType.DT_TEXT || dataType == DataType.DT_NTEXT;
        }
    }
}
