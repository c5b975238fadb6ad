/*
 * Adds an image index, tip text and requested range to the smart-tag base session and supplies
 * SmartTagControl, bound to this session, as popup content. Subclasses still provide OnActivated.
 */
using System.Windows;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    public abstract class SqlSmartTagSession : SmartTagSession
    {
        public int ImageIndex { get; private set; }
        public string TipContent { get; private set; }
        public TextRange RequestedRange { get; private set; }

        protected SqlSmartTagSession(int imageIndex, string tipContent, TextRange requestedRange)
        {
            ImageIndex = imageIndex;
            TipContent = tipContent;
            RequestedRange = requestedRange;
        }

        /// <summary>
        /// The base class calls this once per opening and keeps the returned control as the popup
        /// content.
        /// </summary>
        protected override FrameworkElement CreatePopupContent()
        {
            return new SmartTagControl(this);
        }
    }
}
