/*
 * Collects the settings for a documentation run: a title, an output folder, and which of five
 * formats (Word, RTF, CHM, HTML, HTML frameset) to produce. Changing the title, the folder or
 * either HTML toggle re-derives every output path through SetOutputPaths. Each path setter then
 * re-queries whether OkCommand can run. OK is enabled while at least one format is on. Executing
 * it checks the help compiler (only for CHM), then the title, then the folder; on the first
 * failure it shows an error and leaves DialogResult unchanged, and otherwise it sets DialogResult
 * to true. Outputs then yields one DocumentationOutput per enabled format.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;

using GalaSoft.MvvmLight.Command;

using GarbeNix.Common.Helper;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.DocumentGen;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
  internal class GenerateDocumentationDialogViewModel : MessengerViewModel
  {
    private readonly string _helpCompilerFileName;
    private bool _chmEnabled;
    private string _chmFileName;
    /// <summary>
    /// Null means the dialog is still open; Cancel sets false, and OK sets true only after all its
    /// checks pass.
    /// </summary>
    private bool? _dialogResult;
    private string _documentTitle;
    private bool _htmlClearFolderContents;
    private bool _htmlEnabled;
    private string _htmlFolderName;
    private bool _htmlFramesetClearFolderContents;
    private bool _htmlFramesetEnabled;
    private string _htmlFramesetFolderName;
    private string _outputFolder;
    private bool _rtfEnabled;
    private string _rtfFileName;
    private bool _wordEnabled;
    private string _wordFileName;

    /// <summary>
    /// Initializes a new instance of the <see cref="GenerateDocumentationDialogViewModel"/> class.
    /// </summary>
    /// <param name="token">The <see cref="Guid"/> identifier associated with this instance.</param>
    /// <param name="dispatcher">The <see cref="IDispatcher"/> to use.</param>
    /// <param name="dialogProvider">The <see cref="IExtendedDialogProvider"/> to use.</param>
    /// <param name="defaultDocumentTitle">The default <see cref="DocumentTitle"/> value.</param>
    /// <param name="defaultOutputFolder">The default <see cref="OutputFolder"/> value.</param>
    /// <param name="helpCompilerFileName">The path to the Html Help Workshop compiler.</param>
    [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Reviewed.")]
    public GenerateDocumentationDialogViewModel(
      Guid token,
      IDispatcher dispatcher,
      IExtendedDialogProvider dialogProvider,
      string defaultDocumentTitle,
      string defaultOutputFolder,
      string helpCompilerFileName)
      : base(token, dispatcher, dialogProvider)
    {
      _helpCompilerFileName = helpCompilerFileName;

      // Commands must exist before OutputFolder and DocumentTitle are assigned, because those
      // setters run SetOutputPaths, whose path setters call OkCommand.RaiseCanExecuteChanged.
      InitializeCommands();

      // OutputFolder is set before DocumentTitle, so SetOutputPaths runs twice; the second run has
      // both values and produces the final paths.
      OutputFolder = defaultOutputFolder;
      DocumentTitle = defaultDocumentTitle;
    }

    public RelayCommand BrowseFolderCommand { get; private set; }

    public RelayCommand CancelCommand { get; private set; }

    [Localizable(false)]
    public bool ChmEnabled
    {
      get
      {
        return _chmEnabled;
      }
      set
      {
        if (_chmEnabled == value)
          return;

        _chmEnabled = value;
        RaisePropertyChanged("ChmEnabled");
      }
    }

    [Localizable(false)]
    public string ChmFileName
    {
      get
      {
        return _chmFileName;
      }
      set
      {
        if (_chmFileName == value)
          return;

        _chmFileName = value;
        RaisePropertyChanged("ChmFileName");
        // A path change re-queries OkCommand's CanExecute so bound buttons refresh.
        OkCommand.RaiseCanExecuteChanged();
      }
    }

    [Localizable(false)]
    public bool? DialogResult
    {
      get
      {
        return _dialogResult;
      }
      private set
      {
        if (_dialogResult == value)
          return;

        _dialogResult = value;
        RaisePropertyChanged("DialogResult");
      }
    }

    [Localizable(false)]
    public string DocumentTitle
    {
      get
      {
        return _documentTitle;
      }
      set
      {
        if (_documentTitle == value)
          return;

        _documentTitle = value;
        // Derived paths are recomputed, raising their own notifications, before DocumentTitle's
        // own change is announced.
        SetOutputPaths();
        RaisePropertyChanged("DocumentTitle");
      }
    }

    [Localizable(false)]
    public bool HtmlClearFolderContents
    {
      get
      {
        return _htmlClearFolderContents;
      }
      set
      {
        if (_htmlClearFolderContents == value)
          return;

        _htmlClearFolderContents = value;
        RaisePropertyChanged("HtmlClearFolderContents");
      }
    }

    [Localizable(false)]
    public bool HtmlEnabled
    {
      get
      {
        return _htmlEnabled;
      }
      set
      {
        if (_htmlEnabled == value)
          return;

        _htmlEnabled = value;
        // The HTML toggles decide whether the two HTML folders get distinct names, so flipping
        // either one must recompute the paths.
        SetOutputPaths();
        RaisePropertyChanged("HtmlEnabled");
      }
    }

    [Localizable(false)]
    public string HtmlFolderName
    {
      get
      {
        return _htmlFolderName;
      }
      set
      {
        if (_htmlFolderName == value)
          return;

        _htmlFolderName = value;
        RaisePropertyChanged("HtmlFolderName");
        OkCommand.RaiseCanExecuteChanged();
      }
    }

    [Localizable(false)]
    public bool HtmlFramesetClearFolderContents
    {
      get
      {
        return _htmlFramesetClearFolderContents;
      }
      set
      {
        if (_htmlFramesetClearFolderContents == value)
          return;

        _htmlFramesetClearFolderContents = value;
        RaisePropertyChanged("HtmlFramesetClearFolderContents");
      }
    }

    [Localizable(false)]
    public bool HtmlFramesetEnabled
    {
      get
      {
        return _htmlFramesetEnabled;
      }
      set
      {
        if (_htmlFramesetEnabled == value)
          return;

        _htmlFramesetEnabled = value;
        // Same recomputation as for HtmlEnabled, since the frameset toggle shares that naming
        // rule.
        SetOutputPaths();
        RaisePropertyChanged("HtmlFramesetEnabled");
      }
    }

    [Localizable(false)]
    public string HtmlFramesetFolderName
    {
      get
      {
        return _htmlFramesetFolderName;
      }
      set
      {
        if (_htmlFramesetFolderName == value)
          return;

        _htmlFramesetFolderName = value;
        RaisePropertyChanged("HtmlFramesetFolderName");
        OkCommand.RaiseCanExecuteChanged();
      }
    }

    public RelayCommand OkCommand { get; private set; }

    [Localizable(false)]
    public string OutputFolder
    {
      get
      {
        return _outputFolder;
      }
      set
      {
        if (_outputFolder == value)
          return;

        _outputFolder = value;
        SetOutputPaths();
        RaisePropertyChanged("OutputFolder");
      }
    }

    /// <summary>
    /// Lazy iterator: flags and paths are read when it is enumerated, not when the property is
    /// read, so it reflects values current at enumeration. The order is Word, RTF, CHM, HTML, then
    /// frameset.
    /// </summary>
    public IEnumerable<DocumentationOutput> Outputs
    {
      get
      {
        if (WordEnabled)
          yield return new DocumentationOutput("OpenXml", WordFileName);

        if (RtfEnabled)
          yield return new DocumentationOutput("Rtf", RtfFileName);

        // Only the CHM output carries the help compiler path, which OK has already checked for
        // existence.
        if (ChmEnabled)
          yield return new DocumentationOutput("Chm", ChmFileName)
                       {
                         ChmCompilerFileName = HelpCompilerFileName
                       };

        // HTML outputs carry a folder instead of a file, plus whether that folder's contents are
        // cleared first.
        if (HtmlEnabled)
          yield return new DocumentationOutput("Html", HtmlFolderName)
                       {
                        ClearFolderContents = HtmlClearFolderContents
                       };

        if (HtmlFramesetEnabled)
          yield return new DocumentationOutput("HtmlFrameset", HtmlFramesetFolderName)
                       {
                         ClearFolderContents = HtmlFramesetClearFolderContents
                       };
      }
    }

    [Localizable(false)]
    public bool RtfEnabled
    {
      get
      {
        return _rtfEnabled;
      }
      set
      {
        if (_rtfEnabled == value)
          return;

        _rtfEnabled = value;
        RaisePropertyChanged("RtfEnabled");
      }
    }

    [Localizable(false)]
    public string RtfFileName
    {
      get
      {
        return _rtfFileName;
      }
      set
      {
        if (_rtfFileName == value)
          return;

        _rtfFileName = value;
        RaisePropertyChanged("RtfFileName");
        OkCommand.RaiseCanExecuteChanged();
      }
    }

    [Localizable(false)]
    public bool WordEnabled
    {
      get
      {
        return _wordEnabled;
      }
      set
      {
        if (_wordEnabled == value)
          return;

        _wordEnabled = value;
        RaisePropertyChanged("WordEnabled");
      }
    }

    [Localizable(false)]
    public string WordFileName
    {
      get
      {
        return _wordFileName;
      }
      set
      {
        if (_wordFileName == value)
          return;

        _wordFileName = value;
        RaisePropertyChanged("WordFileName");
        OkCommand.RaiseCanExecuteChanged();
      }
    }

    private string HelpCompilerFileName
    {
      get
      {
        return _helpCompilerFileName;
      }
    }

    /// <summary>
    /// True when any format is enabled; paths and title are not checked here but in OK.
    /// </summary>
    private bool OKAllowed
    {
      get
      {
        return WordEnabled
               || HtmlEnabled
               || HtmlFramesetEnabled
               || RtfEnabled
               || ChmEnabled;
      }
    }

    /// <summary>
    /// Replaces every invalid path character and file-name character with replacementCharacter, one
    /// character at a time through Aggregate. For example, "A/B:C" with '_' becomes "A_B_C".
    /// </summary>
    private static string GetSafeFolderName(string fileName, char replacementCharacter)
    {
      return Path.GetInvalidPathChars()
                 .Concat(Path.GetInvalidFileNameChars())
                 .Aggregate(fileName, (current, c) => current.Replace(c, replacementCharacter));
    }

    private void BrowseFolder()
    {
      string folder;

      // OutputFolder changes only when the folder dialog returns true; its setter then recomputes
      // all paths.
      if (DialogProvider.GetFolder(out folder, Strings.GenerateDocumentationDialogViewModel_Please_select_a_folder_for_the_output_to_be_placed_in_, null))
        OutputFolder = folder;
    }

    private void Cancel()
    {
      DialogResult = false;
    }

    private void InitializeCommands()
    {
      OkCommand = new RelayCommand(OK, () => OKAllowed);
      CancelCommand = new RelayCommand(Cancel);
      BrowseFolderCommand = new RelayCommand(BrowseFolder);
    }

    private void OK()
    {
      // The checks run in order, and the first one that fails shows its error and returns without
      // setting DialogResult. The compiler file must exist only when CHM output is chosen.
      if (ChmEnabled
        && !File.Exists(HelpCompilerFileName))
      {
        var message = string.Format(CultureInfo.CurrentCulture,
                                    Strings.GenerateDocumentationDialogViewModel_The_HTML_Help_Workshop_compiler_could_not_be_found_in_the_path___0____If_you_have_the_HTML_Help_Workshop_installed_in_another_location__please_edit_your_preferences_to_reflect_this_,
                                    HelpCompilerFileName);

        DialogProvider.ShowError(Strings.GenerateDocumentationDialogViewModel_HTML_Help_Workshop_compiler_not_found, message);

        return;
      }

      if (string.IsNullOrEmpty(DocumentTitle))
      {
        DialogProvider.ShowError(Strings.GenerateDocumentationDialogViewModel_No_document_title_specified,
                                 Strings.GenerateDocumentationDialogViewModel_Please_specify_a_title_for_the_document_s__to_be_generated_);
        return;
      }

      if (string.IsNullOrEmpty(OutputFolder))
      {
        DialogProvider.ShowError(Strings.GenerateDocumentationDialogViewModel_No_output_folder_name_specified,
                                 Strings.GenerateDocumentationDialogViewModel_Please_specify_a_valid_folder_name_for_the_output_to_be_placed_in_);
        return;
      }

      // A non-empty folder must still pass FileHelper.IsValidFolderName.
      if (!FileHelper.IsValidFolderName(OutputFolder))
      {
        DialogProvider.ShowError(Strings.GenerateDocumentationDialogViewModel_Invalid_output_folder_name_specified,
                                 Strings.GenerateDocumentationDialogViewModel_Please_specify_a_valid_folder_name_for_the_output_to_be_placed_in_);
        return;
      }

      DialogResult = true;
    }

    private void SetOutputPaths()
    {
      // Nulls become empty strings so paths can be built before both title and folder are set, as
      // happens during construction.
      var documentTitle = DocumentTitle ?? string.Empty;
      var outputFolder = OutputFolder ?? string.Empty;

      // A backslash is appended only when missing, so "C:\Docs" and "C:\Docs\" both give the
      // prefix "C:\Docs\".
      if (!outputFolder.EndsWith(@"\", StringComparison.Ordinal))
        outputFolder += @"\";

      // Word, CHM and RTF share one base name built from the title, differing only by the
      // extension taken from the string resources.
      WordFileName = outputFolder + documentTitle.GetSafeFileName('_') + Strings.GenerateDocumentationDialogViewModel__docx;
      ChmFileName = outputFolder + documentTitle.GetSafeFileName('_') + Strings.GenerateDocumentationDialogViewModel__chm;
      RtfFileName = outputFolder + documentTitle.GetSafeFileName('_') + Strings.GenerateDocumentationDialogViewModel__rtf;

      // Only when both HTML formats are on do the format resources give them different folder
      // names. Otherwise both get the same plain folder name, since at most one of them is
      // produced.
      if (HtmlEnabled
        && HtmlFramesetEnabled)
      {
        HtmlFolderName = outputFolder + string.Format(CultureInfo.InvariantCulture,
                                                      Strings.GenerateDocumentationDialogViewModel__0__HTML, 
                                                      GetSafeFolderName(documentTitle, '_'));

        HtmlFramesetFolderName = outputFolder + string.Format(CultureInfo.InvariantCulture,
                                                              Strings.GenerateDocumentationDialogViewModel__0__HTMLFrameset,
                                                              GetSafeFolderName(documentTitle, '_'));
      }
      else
      {
        HtmlFolderName = outputFolder + GetSafeFolderName(documentTitle, '_');
        HtmlFramesetFolderName = outputFolder + GetSafeFolderName(documentTitle, '_');
      }
    }
  }
}
