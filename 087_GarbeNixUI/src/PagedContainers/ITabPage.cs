/*
 * A tab page contract. As an IWin32Window it exposes a window handle. It holds the title,
 * subtitle, file name and modified, savable and selected flags, plus several images; the hot and
 * screen images are read-only.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GarbeNix.UI.PagedContainers
{
    public interface ITabPage : IWin32Window
    {
        Image BigImage { get; set; }
        string DisplayTitle { get; }
        bool FileBased { get; set; }
        string FileName { get; set; }
        Image HotImage { get; }
        Image Image { get; set; }
        Image LastScreenImage { get; }
        bool Modified { get; }
        bool Savable { get; set; }
        Image ScreenImage { get; }
        bool Selected { get; set; }
        string Subtitle { get; }
        string Title { get; set; }
    }
}
