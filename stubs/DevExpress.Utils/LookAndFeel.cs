// Stand-in for DevExpress.LookAndFeel and DevExpress.Skins (DevExpress.Utils assembly): the skin and
// paint-style settings. The stand-ins paint with the stock WinForms look, so these only hold the values.
using System;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public class UserLookAndFeel
    {
        private static readonly UserLookAndFeel _default = new UserLookAndFeel();
        private string _skinName = "DevExpress Style";
        private LookAndFeelStyle _style = LookAndFeelStyle.Skin;
        private bool _useDefault = true;

        public static UserLookAndFeel Default => _default;

        public event EventHandler StyleChanged;
        private void Fire() => StyleChanged?.Invoke(this, EventArgs.Empty);

        /// <summary>When set, the skin and style come from Default.</summary>
        public bool UseDefaultLookAndFeel { get => _useDefault; set { _useDefault = value; Fire(); } }
        public bool UseWindowsXPTheme { get; set; }
        public string SkinName { get => UseDefaultLookAndFeel && this != _default ? _default.SkinName : _skinName; set { _skinName = value; Fire(); } }
        public LookAndFeelStyle Style { get => UseDefaultLookAndFeel && this != _default ? _default.Style : _style; set { _style = value; Fire(); } }
        public string ActiveSkinName => SkinName;
        public LookAndFeelStyle ActiveStyle => Style;

        public void SetSkinStyle(string skinName) { SkinName = skinName; Style = LookAndFeelStyle.Skin; UseDefaultLookAndFeel = false; }
        public void SetFlatStyle() { Style = LookAndFeelStyle.Flat; UseDefaultLookAndFeel = false; }
        public void SetUltraFlatStyle() { Style = LookAndFeelStyle.UltraFlat; UseDefaultLookAndFeel = false; }
        public void SetStyle3D() { Style = LookAndFeelStyle.Style3D; UseDefaultLookAndFeel = false; }
        public void SetDefaultStyle() { UseDefaultLookAndFeel = true; }

        internal static void RaiseDefaultChanged() => _default.Fire();
    }

    public static class LookAndFeelHelper
    {
        /// <summary>Tells every control that follows the default look and feel that it changed.</summary>
        public static void ForceDefaultLookAndFeelChanged() => UserLookAndFeel.RaiseDefaultChanged();
    }
}

namespace DevExpress.Skins
{
    public static class SkinManager
    {
        public static bool AllowFormSkins { get; private set; }
        public static bool AllowMdiFormSkins { get; private set; }
        public static void EnableFormSkins() => AllowFormSkins = true;
        public static void DisableFormSkins() => AllowFormSkins = false;
        public static void EnableMdiFormSkins() => AllowMdiFormSkins = true;
    }
}
