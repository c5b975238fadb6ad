/*
 * Shows the parameter editor as a modal dialog for the given parameter names and returns the
 * entered name-value pairs; when the dialog result is false or null, it returns an empty
 * dictionary instead.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.UI.Destinations.Rest.Views;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest
{
    public class ParametersDialogService : IParametersDialogService
    {
        public Dictionary<string,string> ShowParametersDialog(IList<string> parameters)
        {
            var editor = new ParametersEditor(parameters);
            var dialogResult = editor.ShowDialog();
            if (dialogResult == true)
                return editor.Parameters;

            return new Dictionary<string, string>();
        }
    }
}
