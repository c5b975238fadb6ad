/*
 * Defines the contract for a format's settings: an observable collection of output columns, a
 * settings dictionary, and Validate and Save operations.
 */
using GarbeNix.TaskFactory.Components.UI;
using GarbeNix.TaskFactory.Models;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.ViewModels
{
    public interface IFormatSettings
    {
        ObservableCollection<OutputColumn> UnpackedOutputColumns { get; }
        string Validate();
        void Save();
        Dictionary<string, object> Settings { get; }
    }
}
