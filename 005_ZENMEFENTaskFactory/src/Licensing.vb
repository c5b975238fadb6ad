' Decides whether the running component may be used under the installed license. CheckLicense
' first asks ShouldCheckLicense whether the host process needs checking at all. It then fetches
' the license and throws when none exists or when a full, non-trial license lacks the requested
' feature. GetLicenseDetails rebuilds the request from the assembly file's product version on each
' call, and IsTrialOrNotRegistered and GetEditionName reuse it, treating a missing license as a
' trial.
Imports System.Diagnostics
Imports System.Windows.Forms
Imports GarbeNix.Common.SoftSecure
Imports GarbeNix.Common.Wrappers
Imports GarbeNix.Common.SoftSecure.Client
Public Class Licensing

    Private Shared Function ShouldCheckLicense() As Boolean
        ' ProcessName carries no .exe suffix, and upper-casing it makes the matches below ignore
        ' case.
        Dim name As String = Process.GetCurrentProcess().ProcessName.ToUpper()
        Select Case (name)
            Case "DTSDEBUGHOST", "DEVENV", "WORKFLOWXCHANGEWIZARD", "WORKFLOWXCHANGEWIZARD.VSHOST"
                Return False
        End Select

        Return Not name.Contains("GARBENIX.WORKBENCH") AndAlso Not name.Contains("GARBENIX.SSISUNIT") AndAlso Not name.Contains("SSISUNITTESTRUNNER")
    End Function

    Public Shared Sub CheckLicense(ByVal licenseFeature As String)
        If ShouldCheckLicense Then
            Dim licenseDetails As LicenseDetails = GetLicenseDetails()

            If licenseDetails Is Nothing Then
                Throw New Exception("TaskFactory is not registered on this machine. Please run the TaskFactory Registration Application.")
            ElseIf licenseDetails Is Nothing OrElse Not licenseDetails.IsTrial Then
                If Not licenseDetails.GetBoolFeatureValue(licenseFeature, False, False) Then
                    Throw New Exception("The version of TaskFactory registered on this machine needs to be upgraded to run this component.")
                End If
            End If
        End If
    End Sub

    Private Shared Function GetLicenseDetails() As LicenseDetails
        Call ClientLicenseManager.CreateInstance(New GarbeNixSoftSecureConstants())

        Dim licenseReleaseDate As DateTime = New DateTime(636264978937635309, DateTimeKind.Utc)
        Dim fileVersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim dllversion As FileVersion = New FileVersion(fileVersionInfo.ProductVersion)

        'twoweeks at 9.3 release
        Return ClientLicenseManager.Instance.GetLicense("TF", dllversion, licenseReleaseDate, TimeSpan.FromDays(14))

    End Function
    Public Shared Function IsTrialOrNotRegistered() As Boolean
        Dim licenseDetails As LicenseDetails = GetLicenseDetails()

        If licenseDetails Is Nothing Then
            Return True
        End If

        Return licenseDetails.IsTrial
    End Function

    Public Shared Function GetEditionName() As String
        Dim licenseDetails As LicenseDetails = GetLicenseDetails()

        If licenseDetails Is Nothing Then
            ' Without a license this is the fixed text Trial; a trial license reports its own
            ' edition name instead.
            Return "Trial"
        End If

        Return licenseDetails.AppLicense.EditionName
    End Function

End Class
