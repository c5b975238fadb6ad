/*
 * Service process that takes an ErrorMessage, submits it through ErrorReport and returns the
 * resulting string as an already completed response. It asks to be shown immediately and reports
 * no progress.
 */
namespace GarbeNix.UI.ErrorReporting
{
    using Common.ServiceProcess;
    using ErrorReportingService;
    using Properties;

    public class SubmitErrorProcess :
        ServiceProcessBase<ErrorMessage, string>
        {
            public SubmitErrorProcess()
            {
            }

            protected override string ProcessTitleInternal
            {
                get
                {
                    return Strings.SubmitErrorProcess_Title;
                }
            }

            protected override bool ShouldShowImmediatelyInternal
            {
                get
                {
                    return true;
                }
            }

            protected override bool ShowsProgressInternal
            {
                get
                {
                    return false;
                }
            }

            protected override WaitableProcessResponse<string> RunProcessInternal(ErrorMessage requestObject)
            {
                // Posts one status message before the call; the submission itself runs
                // synchronously, and the ErrorReport is disposed once SubmitError returns.
                OnStatusUpdated(Strings.SubmitErrorProcess_ContactingServer);
                using (var errorReport = new ErrorReport())
                {
                    return WaitableProcessResponseFactory.GetCompletedResponse(errorReport.SubmitError(requestObject));
                }
            }
        }
}
