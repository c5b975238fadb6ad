/*
 * Runs an action whenever a control's container moves. It uses the WPF window's LocationChanged if
 * there is one, otherwise the Move event of the hosting WinForms form.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;
using WinForms = System.Windows.Forms;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class ControlExtensions
    {
        public static void RegisterContainerMoveHandler(this Control control, Action action)
        {
            // Resolved once at call time, so the control must already be in its window or form. If
            // neither is found, nothing is subscribed.
            Window window = Window.GetWindow(control);
            if (window != null)
            {
                window.LocationChanged += (sender, args) => action.Raise();
            }
            else
            {
                WinForms.Form form = WpfToWinFormsHelper.FindParentFormForWpfUserControl(control);
                if (form != null)
                {
                    form.Move += (sender, args) => action.Raise();
                }
            }
        }
    }
}
