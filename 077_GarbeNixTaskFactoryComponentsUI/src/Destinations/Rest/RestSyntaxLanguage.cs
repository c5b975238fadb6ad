/*
 * Defines an editor language keyed "GarbeNix.Rest" whose one added service is the auto-complete
 * provider, so every editor using it gets column and variable completion. The static constructor
 * registers the display classification types before first use.
 */
using System.Collections.Generic;
using ActiproSoftware.Text.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest
{
    public class RestSyntaxLanguage : SyntaxLanguage
    {
        static RestSyntaxLanguage()
        {
            new DisplayItemClassificationTypeProvider().RegisterAll();
        }
        public RestSyntaxLanguage( List<string> inputColumns, List<string> variables ) : base( "GarbeNix.Rest" )
        {
            RegisterService(new RestAutoCompleteProvider(inputColumns, variables));
        }
    }
}
