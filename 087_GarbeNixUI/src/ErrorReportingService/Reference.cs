namespace GarbeNix.UI.ErrorReportingService {
    
    #pragma warning disable 1591
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    public delegate void SearchResolutionsCompletedEventHandler(object sender, SearchResolutionsCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    public delegate void SubmitErrorCompletedEventHandler(object sender, SubmitErrorCompletedEventArgs e);
}
