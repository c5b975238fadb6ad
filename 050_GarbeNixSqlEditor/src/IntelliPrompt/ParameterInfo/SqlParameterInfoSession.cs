/*
 * Keeps a parameter-info popup session for a set of function overloads, and adds one signature
 * item to the session for each overload. The host sets ParameterIndex and LastFuntionListIndex
 * from outside. GetContent uses the displayed selection to pick an overload, builds markup from
 * its title and parameters with the current parameter in bold, and passes that markup to the
 * content provider factory.
 */
using System.Collections.Generic;
using System.Text;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;

namespace GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo
{
    internal class SqlParameterInfoSession : ParameterInfoSession, IParameterizedContentProvider
    {
        public SqlParameterInfoSession(IEnumerable<IntelliPromptParameterInfoOverload> overloads,
            FunctionParameterAccelerationEntity functionParameterAccelerationEntity, int displayOffset, int caretOffset)
        {
            Overloads = new List<IntelliPromptParameterInfoOverload>(overloads);
            foreach (var overload in Overloads)
            {
                Items.Add(new SignatureItem(this, overload));
            }
            FunctionParameterAccelerationEntity = functionParameterAccelerationEntity;
            LastFuntionListIndex = -1;
            // The range runs from the display offset to the caret offset given by the caller.
            TextRange = new TextRange(displayOffset, caretOffset);
        }

        public IList<IntelliPromptParameterInfoOverload> Overloads { get; private set; }

        public FunctionParameterAccelerationEntity FunctionParameterAccelerationEntity { get; private set; }

        public int SelectedIndex
        {
            // Subtracts one from DisplaySelectedIndex so the value can index Overloads; for
            // example, a display value of 1 selects Overloads[0].
            get { return DisplaySelectedIndex - 1; }
        }

        public int LastFuntionListIndex { get; set; }

        public object GetContent()
        {
            var selectedIndex = SelectedIndex;
            // An index outside Overloads, such as -1, gives an empty string instead of an
            // exception.
            if (selectedIndex >= 0 && selectedIndex < Overloads.Count)
            {
                var overload = Overloads[selectedIndex];
                // A null ParameterIndex becomes -1, which matches no loop index, so no parameter
                // is shown in bold.
                return ContentProviderFactory.CreateContentProvider(_getParameterInfoText(overload.Title, overload.Parameters, ParameterIndex ?? -1)).GetContent();
            }
            return string.Empty;
        }

        private static string _getParameterInfoText(string title, IList<IntelliPromptParameterInfoEntry> parameters, int currentParameterIndex)
        {
            var result = new StringBuilder(128);
            for (var i = 0; i < parameters.Count; i++)
            {
                // A separator goes in only once something has been written, so three parameters
                // give "a, b, c".
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                var parameter = parameters[i];
                if (i == currentParameterIndex)
                {
                    result.Append("<b>");
                }
                result.Append(parameter.ParameterName);
                if (!string.IsNullOrEmpty(parameter.ParameterType))
                {
                    // The type is shown only when it is non-empty, and its text comes from
                    // IntelliPromptCache.
                    result.Append(" ").Append(IntelliPromptCache.TypeDescription(parameter.ParameterType));
                }
                if (i == currentParameterIndex)
                {
                    result.Append("</b>");
                }
            }
            // The title goes on its own line above the parameter list; a list with no parameters
            // leaves only the title and the break.
            return title + "<br/>" + result;
        }

        public int? ParameterIndex { get; set; }

        public TextRange TextRange { get; private set; }
    }
}
