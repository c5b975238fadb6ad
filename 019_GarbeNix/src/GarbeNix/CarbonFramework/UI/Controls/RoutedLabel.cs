/*
 * A label that, on mouse up, runs the Command of its Target when that target is a Button with a
 * command set, passing null as the parameter.
 */
using System.Windows.Controls;
using System.Windows.Input;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    public class RoutedLabel : Label
    {
        protected override void OnMouseUp(MouseButtonEventArgs e)
        {
            base.OnMouseUp(e);
            var b = Target as Button;
            if (b != null && b.Command != null)
            {
                b.Command.Execute(null);
            }
        }
    }
}
