// Stand-in for the Windows API Code Pack common file dialogs (Microsoft.WindowsAPICodePack.Dialogs):
// each dialog copies its settings onto the matching Windows Forms dialog (OpenFileDialog,
// SaveFileDialog, FolderBrowserDialog) and shows that one.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Microsoft.WindowsAPICodePack.Dialogs
{
    public enum CommonFileDialogResult
    {
        None = 0,
        Ok = 1,
        Cancel = 2
    }

    /// <summary>
    /// One entry of the file type list: a display name and its patterns separated by ';' or ','.
    /// </summary>
    public class CommonFileDialogFilter
    {
        public CommonFileDialogFilter(string displayName, string extensionList)
        {
            DisplayName = displayName;
            Extensions = new Collection<string>((extensionList ?? string.Empty)
                .Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(x => x.Trim().TrimStart('*').TrimStart('.'))
                .ToList());
        }

        public string DisplayName { get; set; }

        public Collection<string> Extensions { get; private set; }

        internal string ToFilterString()
        {
            string patterns = Extensions.Count == 0 ? "*.*" : string.Join(";", Extensions.Select(x => "*." + x));
            return DisplayName + "|" + patterns;
        }
    }

    public abstract class CommonFileDialog : IDisposable
    {
        private readonly List<string> _fileNames = new List<string>();

        protected CommonFileDialog()
        {
            Filters = new Collection<CommonFileDialogFilter>();
        }

        public bool AddToMostRecentlyUsedList { get; set; }

        public string DefaultExtension { get; set; }

        public string DefaultFileName { get; set; }

        public bool EnsureFileExists { get; set; }

        public bool EnsurePathExists { get; set; }

        public bool EnsureValidNames { get; set; }

        public string FileName
        {
            get { return _fileNames.FirstOrDefault(); }
        }

        public Collection<CommonFileDialogFilter> Filters { get; private set; }

        public string InitialDirectory { get; set; }

        public string Title { get; set; }

        protected List<string> FileNameList
        {
            get { return _fileNames; }
        }

        protected string FilterString
        {
            get { return string.Join("|", Filters.Select(x => x.ToFilterString())); }
        }

        public CommonFileDialogResult ShowDialog()
        {
            return Show(null);
        }

        public CommonFileDialogResult ShowDialog(IntPtr ownerWindowHandle)
        {
            return Show(ownerWindowHandle == IntPtr.Zero ? null : new OwnerWindow(ownerWindowHandle));
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
        }

        protected abstract CommonFileDialogResult Show(IWin32Window owner);

        protected static CommonFileDialogResult ToResult(DialogResult result)
        {
            return result == DialogResult.OK ? CommonFileDialogResult.Ok : CommonFileDialogResult.Cancel;
        }

        private sealed class OwnerWindow : IWin32Window
        {
            public OwnerWindow(IntPtr handle)
            {
                Handle = handle;
            }

            public IntPtr Handle { get; private set; }
        }
    }

    public class CommonOpenFileDialog : CommonFileDialog
    {
        public IEnumerable<string> FileNames
        {
            get { return FileNameList; }
        }

        public bool IsFolderPicker { get; set; }

        public bool Multiselect { get; set; }

        protected override CommonFileDialogResult Show(IWin32Window owner)
        {
            FileNameList.Clear();
            if (IsFolderPicker)
            {
                using (var dialog = new FolderBrowserDialog { Description = Title ?? string.Empty, ShowNewFolderButton = !EnsurePathExists })
                {
                    if (!string.IsNullOrEmpty(InitialDirectory) && Directory.Exists(InitialDirectory))
                    {
                        dialog.SelectedPath = InitialDirectory;
                    }

                    CommonFileDialogResult result = ToResult(owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner));
                    if (result == CommonFileDialogResult.Ok)
                    {
                        FileNameList.Add(dialog.SelectedPath);
                    }

                    return result;
                }
            }

            using (var dialog = new OpenFileDialog())
            {
                dialog.CheckFileExists = EnsureFileExists;
                dialog.CheckPathExists = EnsurePathExists;
                dialog.Multiselect = Multiselect;
                dialog.Title = Title;
                dialog.InitialDirectory = InitialDirectory;
                dialog.Filter = FilterString;
                CommonFileDialogResult result = ToResult(owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner));
                if (result == CommonFileDialogResult.Ok)
                {
                    FileNameList.AddRange(dialog.FileNames);
                }

                return result;
            }
        }
    }

    public class CommonSaveFileDialog : CommonFileDialog
    {
        public bool OverwritePrompt { get; set; }

        protected override CommonFileDialogResult Show(IWin32Window owner)
        {
            FileNameList.Clear();
            using (var dialog = new SaveFileDialog())
            {
                dialog.CheckPathExists = EnsurePathExists;
                dialog.ValidateNames = EnsureValidNames;
                dialog.OverwritePrompt = OverwritePrompt;
                dialog.DefaultExt = DefaultExtension == null ? string.Empty : DefaultExtension.TrimStart('.');
                dialog.AddExtension = !string.IsNullOrEmpty(DefaultExtension);
                dialog.FileName = DefaultFileName;
                dialog.Title = Title;
                dialog.InitialDirectory = InitialDirectory;
                dialog.Filter = FilterString;
                CommonFileDialogResult result = ToResult(owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner));
                if (result == CommonFileDialogResult.Ok)
                {
                    FileNameList.Add(dialog.FileName);
                }

                return result;
            }
        }
    }
}
