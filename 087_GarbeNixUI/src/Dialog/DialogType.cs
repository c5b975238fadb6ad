/*
 * Kinds of dialog; ShowYesNo takes one to choose its style.
 */
namespace GarbeNix.UI.Dialog
{
    public enum DialogType
    {
        Warning = 0,
        Error = 1,
        Information = 2,
        Question = 3
    }
}
