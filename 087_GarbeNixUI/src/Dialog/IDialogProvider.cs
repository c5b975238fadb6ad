/*
 * Hides the dialog implementation behind one contract. ApplyOwner returns the same window type, so
 * a call can be chained. Each picker returns false when nothing is chosen and gives the chosen
 * path through its out parameter.
 */
using System.Windows;

namespace GarbeNix.UI.Dialog
{
    public interface IDialogProvider
    {
        T ApplyOwner<T>(T window) where T : Window;

        bool GetFolder(out string folderName, string description, string @default);

        bool GetOpenFileName(out string fileName, string extension, string filter, string title, string initialFolder);

        bool GetSaveFileName(out string fileName, string extension, string filter, string title, string @default, string initialFolder);

        void ShowError(string instruction, string content);

        void ShowInfo(string instruction, string content);

        void ShowWarning(string instruction, string content);

        bool ShowYesNo(DialogType type, string instruction, string content);
    }
}
