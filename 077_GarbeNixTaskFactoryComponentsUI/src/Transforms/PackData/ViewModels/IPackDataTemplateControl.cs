using GarbeNix.TaskFactory.Models;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels
{
    /// <summary>
    /// Options are passed by key to template generation, so keys must match what generators read.
    /// </summary>
    public interface IPackDataTemplateControl
    {
        /// <summary>
        /// Gets the options to control template generation
        /// </summary>
        Dictionary<string, object> Options { get; }

    }
}
