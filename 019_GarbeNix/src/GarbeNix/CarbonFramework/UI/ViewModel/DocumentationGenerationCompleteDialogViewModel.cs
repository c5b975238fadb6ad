/*
 * Builds the view model for the dialog shown when documentation generation finishes. The
 * constructor checks each of five output types, and each type is enabled only when a matching
 * output names a file that exists. The path of that file is kept for an open command whose
 * CanExecute reads the same enabled flag. ProcessStartHelper does the opening and reports through
 * the dialog provider. OkCommand closes the dialog by setting DialogResult to true, which raises a
 * property change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.DocumentGen;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    internal class DocumentationGenerationCompleteDialogViewModel : MessengerViewModel
    {
        /// <summary>
        /// Each path field is assigned only when its output's ExecutableOutput exists as a file;
        /// otherwise it stays null, and its command cannot execute.
        /// </summary>
        private string _chmFileName;
        private bool? _dialogResult;
        private string _htmlFolderName;
        private string _htmlFramesetFolderName;
        private string _rtfFileName;
        private string _wordFileName;

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex.")]
        public DocumentationGenerationCompleteDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
			IList<DocumentationOutput> outputs)
            : base(token, dispatcher, dialogProvider)
        {
            // A null list fails here, before any lookup enumerates it.
            if (outputs == null)
            {
                throw new ArgumentNullException("outputs");
            }

            // For example, an output with DocumentationType "rtf" and an existing file sets
            // RtfEnabled to true and _rtfFileName to its path. "Html" and "HtmlFrameset" are told
            // apart because the match is a whole-string equality, not a prefix match.
            SetDocumentationProperties(outputs, "Rtf", x => RtfEnabled = x, x => _rtfFileName = x);
            SetDocumentationProperties(outputs, "Chm", x => ChmEnabled = x, x => _chmFileName = x);
            SetDocumentationProperties(outputs, "OpenXml", x => WordEnabled = x, x => _wordFileName = x);
            SetDocumentationProperties(outputs, "Html", x => HtmlEnabled = x, x => _htmlFolderName = x);
            SetDocumentationProperties(outputs, "HtmlFrameset", x => HtmlFramesetEnabled = x, 
                x => _htmlFramesetFolderName = x);

            // The flags are set only in this constructor, so each command's availability is fixed
            // for the life of the dialog.
            OpenRtfFileCommand = new RelayCommand(OpenRtfFile, () => RtfEnabled);
            OpenChmFileCommand = new RelayCommand(OpenChmFile, () => ChmEnabled);
            OpenWordFileCommand = new RelayCommand(OpenWordFile, () => WordEnabled);
            OpenHtmlFolderCommand = new RelayCommand(OpenHtmlFolder, () => HtmlEnabled);
            OpenHtmlFramesetFolderCommand = new RelayCommand(OpenHtmlFramesetFolder, () => HtmlFramesetEnabled);

            // OkCommand has no CanExecute predicate, so it is always enabled.
            OkCommand = new RelayCommand(() => DialogResult = true);
        }

        public bool ChmEnabled { get; private set; }

        [Localizable(false)]
		public bool? DialogResult
		{
			get
			{
				return _dialogResult; 
			}
			private set
			{
                // Returning on an equal value keeps a repeated OK from raising a second
                // PropertyChanged.
                if (_dialogResult == value)
                {
                    return;
                }

				_dialogResult = value;
                RaisePropertyChanged("DialogResult");
			}
		}

        public bool HtmlEnabled { get; private set; }

        public bool HtmlFramesetEnabled { get; private set; }

        public RelayCommand OkCommand { get; private set; }

        public RelayCommand OpenChmFileCommand { get; private set; }

        public RelayCommand OpenHtmlFolderCommand { get; private set; }

        public RelayCommand OpenHtmlFramesetFolderCommand { get; private set; }

        public RelayCommand OpenRtfFileCommand { get; private set; }

        public RelayCommand OpenWordFileCommand { get; private set; }

        public bool RtfEnabled { get; private set; }

        public bool WordEnabled { get; private set; }

        /// <summary>
        /// Only the first matching output is used, so a later output of the same type is ignored
        /// even when the first one's file is missing.
        /// </summary>
        private static void SetDocumentationProperties(IEnumerable<DocumentationOutput> outputs, string type, Action<bool> setEnabled,
            Action<string> setTarget)
        {
            DocumentationOutput output =
                outputs.FirstOrDefault(x => String.Equals(x.DocumentationType, type, StringComparison.OrdinalIgnoreCase));

            if ((output != null) && File.Exists(output.ExecutableOutput))
            {
                setEnabled(true);
                setTarget(output.ExecutableOutput);

                return;
            }

            setEnabled(false);
        }

        /// <summary>
        /// Each open method passes its stored path and the dialog provider to
        /// ProcessStartHelper.StartProcess.
        /// </summary>
        private void OpenChmFile()
        {
            ProcessStartHelper.StartProcess(_chmFileName, DialogProvider);
        }

        private void OpenHtmlFolder()
        {
            ProcessStartHelper.StartProcess(_htmlFolderName, DialogProvider);
        }

        private void OpenHtmlFramesetFolder()
        {
            ProcessStartHelper.StartProcess(_htmlFramesetFolderName, DialogProvider);
        }

        private void OpenRtfFile()
        {
            ProcessStartHelper.StartProcess(_rtfFileName, DialogProvider);
        }

        private void OpenWordFile()
        {
            ProcessStartHelper.StartProcess(_wordFileName, DialogProvider);
        }
    }
}
