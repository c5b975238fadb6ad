/*
 * Defines a dialog service that takes a list of parameter names and returns a string-to-string
 * dictionary.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest
{
    public interface IParametersDialogService
    {
        Dictionary<string, string> ShowParametersDialog(IList<string> parameters);
    }
}
