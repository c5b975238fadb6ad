/*
 * Hosts the editing surface for one provider entry. SetCarbonProviderEntry picks the entry's own
 * editor or a property grid editor, hands it the parameters and shows it through ActiveControl;
 * with no entry it shows the default control instead. TryCommit asks that editor to commit and
 * passes its answer through the dispatcher to ValidationCompleted. If the editor succeeded, the
 * entry validates the parameters, and an error dialog lists each message on failure.
 * SetCarbonProviderEntry must run first; otherwise TryCommit returns without ever calling
 * onComplete.
 */
using System;
using System.Text;
using System.Windows.Controls;

using GalaSoft.MvvmLight;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.CarbonFramework.UI.Controls;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
  internal class CarbonEditorControlViewModel : ViewModelBase
  {
    private readonly IDispatcher _dispatcher;

    private UserControl _activeControl;
    private CarbonProviderEditor _editor;

    public CarbonEditorControlViewModel(IDispatcher dispatcher)
    {
      if (dispatcher == null)
        throw new ArgumentNullException("dispatcher");

      // The default control is created once and kept in DefaultControl, so SelectEntry can switch
      // back to it without building a new one.
      _activeControl = DefaultControl = new CarbonEditorDefaultContentControl();
      _dispatcher = dispatcher;
    }

    public UserControl ActiveControl
    {
      get
      {
        return _activeControl;
      }
      set
      {
        // Setting the same control again raises no change notification.
        if (Equals(_activeControl, value))
          return;

        _activeControl = value;
        RaisePropertyChanged("ActiveControl");
      }
    }

    public CarbonEditorDefaultContentControl DefaultControl { get; private set; }

    public ICarbonProviderEntry Entry { get; private set; }

    public IOptionGroup Parameters { get; private set; }

    public void SetCarbonProviderEntry(ICarbonProviderEntry entry, IOptionGroup currentParameters)
    {
      Entry = entry;
      // SelectEntry also replaces _editor and ActiveControl; Parameters becomes null when entry is
      // null, which later makes TryCommit bail out.
      Parameters = SelectEntry(entry, currentParameters);
    }

    public void TryCommit(Action<bool> onComplete)
    {
      // editor required for validating parameters,
      // there was probably no call to Set so bail out
      if (_editor == null
        || Parameters == null)
        return;

      // Whenever the editor reports its result, ValidationCompleted is run through
      // _dispatcher.Invoke, so the entry validation and any error dialog go through the
      // dispatcher.
      _editor.TryCommit(x => _dispatcher.Invoke(() => ValidationCompleted(x, onComplete)));
    }

    private static CarbonProviderEditor GetEditor(ICarbonProviderEntry providerEntry)
    {
      var userEditorControl = providerEntry.CreateUserEditorControl();

      // A null from CreateUserEditorControl falls back to the generic property grid editor.
      return userEditorControl ?? new CarbonPropertyGridEditorControl();
    }

    private static string GetErrorMessage(IValidationResult validationResult)
    {
      var builder = new StringBuilder();

      builder.AppendLine(Strings.CarbonPropertyGrid_The_following_configuration_errors_must_be_resolved_before_continuing)
             .AppendLine();

      // Each validation message goes on its own line, after the heading and one blank line.
      validationResult.ValidationErrorMessages.Each(x => builder.AppendLine(x));

      return builder.ToString();
    }

    private IOptionGroup SelectEntry(ICarbonProviderEntry providerEntry, IOptionGroup currentParameters)
    {
      if (providerEntry != null)
      {
        //we have a valid entry, determine parameters we'll use for editing
        var parameters = currentParameters ?? providerEntry.ExpectedCreationParameters;
        _editor = GetEditor(providerEntry);

        if (_editor != null)
        {
          _editor.SetEditableParameters(parameters);
          ActiveControl = _editor;

          return parameters;
        }
      }

      ActiveControl = DefaultControl;

      return null;
    }
    
    private void ValidationCompleted(bool completedOk, Action<bool> onComplete)
    {
      // A failed editor commit reports false without asking the entry to validate.
      if (!completedOk)
      {
        onComplete.Raise(false);
        return;
      }

      // Validation runs against the same Parameters object that SelectEntry handed to the editor.
      var result = Entry.ValidateEnteredParameters(Parameters);

      if (!result.IsValid)
      {
        // The error dialog is anchored to the currently shown control.
        DialogProviderFactory.ForWpfObject(_activeControl)
                             .ShowError(Strings.CarbonPropertyGrid_Validation_error,
                                        GetErrorMessage(result));

        onComplete.Raise(false);
        return;
      }

      onComplete.Raise(true);
    }
  }
}
