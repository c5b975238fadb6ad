// Stand-in for Microsoft.DataTransformationServices.Controls.ExpressionBuilder (SSIS designer, SSDT): the dialog in
// which the user edits an SSIS expression over the package variables. Here a plain text box with the variable names
// listed beside it; OK returns the edited text as Expression.
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;

namespace Microsoft.DataTransformationServices.Controls
{
    public class ExpressionBuilder : Form
    {
        private readonly TextBox _expression = new TextBox();
        private readonly ListBox _variables = new ListBox();

        public Type ResultType { get; private set; }

        public string Expression
        {
            get { return _expression.Text; }
            set { _expression.Text = value ?? string.Empty; }
        }

        protected ExpressionBuilder()
        {
            Text = "Expression Builder";
            Size = new Size(600, 400);
            StartPosition = FormStartPosition.CenterParent;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
            _expression.Multiline = true;
            _expression.Dock = DockStyle.Fill;
            _variables.Dock = DockStyle.Left;
            _variables.Width = 200;
            _variables.DoubleClick += (s, e) =>
            {
                if (_variables.SelectedItem != null) _expression.SelectedText = "@[" + _variables.SelectedItem + "]";
            };
            Controls.Add(_expression);
            Controls.Add(_variables);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public static ExpressionBuilder Instantiate(Variables variables, VariableDispenser variableDispenser, Type expressionType, string expression)
        {
            var builder = new ExpressionBuilder { ResultType = expressionType, Expression = expression };
            if (variables != null)
            {
                foreach (Variable v in variables) builder._variables.Items.Add(v.QualifiedName);
            }
            return builder;
        }
    }
}
