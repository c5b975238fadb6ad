namespace GarbeNix.TaskFactory.Tasks.UI.TFControls
{
    /// <summary>
    /// The WinForms help footer of BaseForm: the editors' shared FooterControl (ZENMEFEN.TaskFactory140.UI)
    /// under the name the task editors use, with the video help address BaseForm sets.
    /// </summary>
    public class FooterControl : ZENMEFEN.TaskFactory.FooterControl
    {
        public string VideoHelpLinkURL { get; set; }
    }
}
