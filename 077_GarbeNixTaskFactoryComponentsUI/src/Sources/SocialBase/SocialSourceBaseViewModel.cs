/*
 * Base view model with helpers shared by source editors: validating output column names and data
 * types, copying each column's "Token Path" property into its ColumnMetadata, and expanding SSIS
 * variable tokens inside strings.
 */
#region Namespaces

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using DotLiquid;
using Microsoft.DataTransformationServices.Controls;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Models;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Sources.SocialBase
{
    public class SocialSourceBaseViewModel : TfViewModelBase
    {
        #region Validation

        /// <summary>
        ///     Validates that all the output columns have a name and that they are valid.
        /// </summary>
        /// <param name="columns"></param>
        /// <returns></returns>
        protected string ValidateOutputColumns(IEnumerable<OutputColumn> columns)
        {
            var validationMessage = string.Empty;

            // Per-column messages are concatenated; when an empty name is met, the messages
            // gathered so far are dropped and only the empty-name message is returned.
            foreach (var column in columns)
            {
                if (string.IsNullOrEmpty(column.Name))
                {
                    // No need to continue validating the rest of the columns since one only is enough to invalidate.
                    return "Column names cannot be empty.\n";
                }
                validationMessage += ValidateForDatatype(column);
            }

            return validationMessage;
        }

        #endregion

        #region Helpers

        protected ObservableCollection<OutputColumn> CreateOutputColumnsList(IList<OutputColumn> columns)
        {
            var outputColumns = new ObservableCollection<OutputColumn>(columns);

            // Sets ColumnMetadata on each list item that has a Token Path property; columns
            // without one keep their existing value.
            foreach (var outputColumn in columns)
            {
                var tokenPathCustomProperty =
                    outputColumn.Properties.FirstOrDefault(x => x.Name == "Token Path");

                if (tokenPathCustomProperty != null)
                {
                    outputColumn.ColumnMetadata = tokenPathCustomProperty.Value;
                }
            }

            return outputColumns;
        }

        protected string ReplaceVariableValue(string value, IVariablesWrapper variables)
        {
            // Matches tokens such as <@User::Name> or <@$Package::Name,suffix>: group 1 is the
            // qualified variable name, and the optional comma suffix is removed along with the
            // token but not read.
            var regex = new Regex(@"<@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>");
            var matches = regex.Matches(value);
            foreach (Match match in matches)
            {
                var variableName = match.Groups[1].Value;

                var variable =
                    variables.Variables.FirstOrDefault(x => x.Name == variableName);

                if (variable != null)
                {
                    var variableValue = variable.Value.ToString();

                    if (variable.DataType == TypeCode.DateTime)
                    {
                        // DateTime variables are reformatted to yyyy-MM-dd; other types use
                        // ToString unchanged.
                        variableValue = Convert.ToDateTime(variableValue).ToString("yyyy-MM-dd");
                    }
                    // The token serves as a regex pattern, so $ is escaped to match literally; in
                    // the replacement $ becomes $$, so a value like a$b is inserted as a$b. Tokens
                    // for unknown variables stay in the string.
                    value = Regex.Replace(value, match.Value.Replace("$", @"\$"),
                        variableValue.Replace("$", "$$"));
                }
            }

            return value;
        }


        #endregion
    }
}
