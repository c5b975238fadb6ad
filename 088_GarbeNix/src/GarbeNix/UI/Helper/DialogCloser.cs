/*
 * Attached DialogResult property that lets bound code close a WPF window by copying its value into
 * Window.DialogResult whenever it changes on a Window.
 */
using System.Windows;

namespace GarbeNix.UI.Helper
{
    public static class DialogCloser
    {
        public static readonly DependencyProperty DialogResultProperty =
            DependencyProperty.RegisterAttached("DialogResult",
            typeof(bool?),
            typeof(DialogCloser),
            new PropertyMetadata(DialogResultChanged));

        public static void SetDialogResult(DependencyObject target, bool? value)
        {
            // A null target is ignored rather than throwing.
            if (target != null)
            {
                target.SetValue(DialogResultProperty, value);
            }
        }


        private static void DialogResultChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var window = d as Window;

            if (window != null)
            {
                window.DialogResult = e.NewValue as bool?;
            }
        }
    }
}
