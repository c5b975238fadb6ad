using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using GarbeNix.Common.SoftSecure;
using GarbeNix.UI.Events;
using GarbeNix.UI.Lists;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// Lists the available application updates: the application name over its new release version.
    /// </summary>
    public class AppUpdatesListBox : GenericSizableListBox<AppUpdate>
    {
        public AppUpdatesListBox()
        {
            this.Renderer = new AppUpdatesListBoxRenderer();
        }
    }

    /// <summary>
    /// Draws an <see cref="AppUpdate"/> as two lines: the application name in bold and the new
    /// version below it.
    /// </summary>
    public class AppUpdatesListBoxRenderer : GenericSizableListBoxRenderer<AppUpdate>
    {
        private const int Margin = 4;

        public override void DrawItem(GenericSizableListBoxDrawItemEventArgs<AppUpdate> e)
        {
            if (e == null)
            {
                return;
            }

            bool selected = (e.State & DrawItemState.Selected) == DrawItemState.Selected;
            using (var back = new SolidBrush(selected ? SystemColors.Highlight : e.BackColor))
            {
                e.Graphics.FillRectangle(back, e.Bounds);
            }

            Color textColor = selected ? SystemColors.HighlightText : SystemColors.ControlText;
            using (var bold = new Font(e.Font, FontStyle.Bold))
            using (var brush = new SolidBrush(textColor))
            {
                e.Graphics.DrawString(e.Item.ApplicationName, bold, brush, e.Bounds.Left + Margin, e.Bounds.Top + Margin);
                e.Graphics.DrawString(VersionText(e.Item), e.Font, brush, e.Bounds.Left + Margin, e.Bounds.Top + Margin + bold.Height);
            }
        }

        public override int MeasureItem(GenericSizableListBoxMeasureItemEventArgs<AppUpdate> e)
        {
            if (e == null)
            {
                return 16;
            }

            return e.Font.Height * 2 + Margin * 3;
        }

        private static string VersionText(AppUpdate update)
        {
            return string.Format(CultureInfo.CurrentCulture, Strings.AppUpdatesListBoxRenderer_New_version___0_,
                update.Version == null ? string.Empty : update.Version.ReleaseVersion.ToString());
        }
    }
}
