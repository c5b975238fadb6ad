namespace GarbeNix.UI.FeatureUsageReportingService {
    #pragma warning disable 1591
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    public delegate void SubmitUsageReportCompletedEventHandler(object sender, SubmitUsageReportCompletedEventArgs e);

}
