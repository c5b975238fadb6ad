using System;
using System.Windows.Forms.Integration;
using GarbeNix.Common.Options;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    /// The editor for providers without their own editor control: the WinForms
    /// <see cref="CarbonPropertyGrid"/> hosted in WPF, which it hands both calls on to.
    /// </summary>
    public class CarbonPropertyGridEditorControl : CarbonProviderEditor
    {
        private readonly CarbonPropertyGrid _propertyGrid = new CarbonPropertyGrid();

        public CarbonPropertyGridEditorControl()
        {
            Content = new WindowsFormsHost { Child = _propertyGrid };
        }

        public override void SetEditableParameters(IOptionGroup editableParameters)
        {
            _propertyGrid.SetEditableParameters(editableParameters);
        }

        public override void TryCommit(Action<bool> onComplete)
        {
            _propertyGrid.TryCommit(onComplete);
        }
    }
}
