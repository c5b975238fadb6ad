' Checks the installed license through the client license manager before a component runs.
' CheckLicense first calls IsExecutedFromDTExec, and only when it returns True does it fetch the
' license. It throws if no license is found, or if a non-trial license lacks the requested
' feature. IsTrialOrNotRegistered and GetEditionName fetch the license again on each call and
' treat a missing license as trial.
Imports System.ComponentModel
Imports GarbeNix.Common
Imports System.Reflection

Public Class Licensing
    ''' <summary>
    ''' Upper-cases the process name first. The four exact names take the empty Case and fall
    ''' through to Return False, as do names that contain the three listed fragments. Every other
    ''' process returns True; for example, a host named MYHOST gives True.
    ''' </summary>
    Private Shared Function IsExecutedFromDTExec() As Boolean
        Dim processName As String = Diagnostics.Process.GetCurrentProcess().ProcessName.ToUpper()
        Select Case processName
            Case "DTSDEBUGHOST",
                "DEVENV",
                    "WORKFLOWXCHANGEWIZARD",
                    "WORKFLOWXCHANGEWIZARD.VSHOST"
                ' the workbench
            Case Else
                If (processName.Contains("GARBENIX.WORKBENCH") OrElse
                    processName.Contains("GARBENIX.SSISUNIT") OrElse
                    processName.Contains("SSISUNITTESTRUNNER")
                    ) Then
                    Return False
                End If
                Return True
        End Select

        Return False
    End Function

#If AZURE_SSIS = False Then
    Public Shared Sub CheckLicense(ByVal licenseFeature As String)
        If IsExecutedFromDTExec() Then
            Dim license As SoftSecure.LicenseDetails = GetLicense()

            If license Is Nothing Then
                Throw New Exception("TaskFactory is not registered on this machine. Please run the TaskFactory Registration Application.")
            End If

            If license Is Nothing OrElse
                Not license.IsTrial AndAlso
                    Not license.GetBoolFeatureValue(licenseFeature, False, False) Then
                Throw New Exception("The version of TaskFactory registered on this machine needs to be upgraded to run this component.")
            End If
        End If
    End Sub

    ''' <summary>
    '''  Handles the call to the Client License Manager.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetLicense() As SoftSecure.LicenseDetails
        ' Setup SoftSecureConstants
        Dim constants As SoftSecure.SoftSecureConstants = New SoftSecure.GarbeNixSoftSecureConstants()
        ' CreateInstance runs again on every GetLicense call, before Instance is read.
        SoftSecure.Client.ClientLicenseManager.CreateInstance(constants)

        ' The fixed build date, the assembly's product version and a 14-day span are all passed to
        ' GetLicense.
        Dim buildDate As Date = New DateTime(636353006220730296, DateTimeKind.Utc)

        Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)
        Return SoftSecure.Client.ClientLicenseManager.Instance.GetLicense("TF", New Wrappers.FileVersion(versionInfo.ProductVersion), buildDate, TimeSpan.FromDays(14))
    End Function

    Public Shared Function IsTrialOrNotRegistered() As Boolean
        Dim license As SoftSecure.LicenseDetails = GetLicense()

        Return license Is Nothing OrElse license.IsTrial
    End Function

    Public Shared Function GetEditionName() As String
        Dim license As SoftSecure.LicenseDetails = GetLicense()

        ' A missing license gives the edition name "Trial".
        Return If(license Is Nothing, "Trial", license.AppLicense.EditionName)
    End Function

#End If
End Class
