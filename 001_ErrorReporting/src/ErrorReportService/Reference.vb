' Client proxy for a SOAP error-reporting web service with two operations: submitting an
' ErrorMessage, which returns a string, and searching with a Search object, which returns a
' DataTable. Each operation can be called synchronously, where Invoke blocks and the first result
' element is cast to the return type. It can also be called asynchronously, where InvokeAsync
' later calls a private completion handler that wraps the outcome in a typed event-args object and
' raises the matching Completed event. The Url and UseDefaultCredentials wrappers share a flag
' recording whether credentials were chosen explicitly, so credentials granted automatically to a
' localhost endpoint are withdrawn when the URL moves elsewhere.
Imports System
Imports System.Data
Imports System.Diagnostics
Imports System.Xml.Serialization
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

Namespace ErrorReportService
''' <summary>
''' The endpoint address is read from application settings when the proxy is built, and every call
''' on an instance uses that instance's URL and credential settings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ErrorReportSoap", [Namespace]:="http://tempuri.org/")>  _
Public Class ErrorReport
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completion delegates are created on the first asynchronous call and reused by later calls;
    ''' InvokeAsync calls them when the response or an error arrives.
    ''' </summary>
    Private SubmitErrorOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SearchResolutionsOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' False only while credentials were switched on automatically for a localhost endpoint; any
    ''' caller assignment through UseDefaultCredentials, or a non-local starting URL, makes it True.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        Me.Url = My.MySettings.Default.ErrorReporting_ErrorReportService_ErrorReport
        ' Example: a settings URL for host localhost on port 8080 counts as local, so default
        ' credentials are switched on.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            ' Must come after the assignment above, because the UseDefaultCredentials setter marks
            ' the value as explicit; clearing the flag here lets the Url setter undo this
            ' automatic grant later.
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' For a non-local endpoint the credentials keep their base-class value, and the flag
            ' stops later Url changes from touching them.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' All three conditions must hold: the old URL is local, nobody set credentials
            ' explicitly, and the new URL is not local. Moving between localhost ports keeps the
            ' credentials, and an explicit caller choice is never overridden.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                MyBase.UseDefaultCredentials = false
            End If
            MyBase.Url = value
        End Set
    End Property
    
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            ' Any assignment, even of the current value, marks the choice as explicit and disables
            ' the automatic withdrawal in the Url setter.
            MyBase.UseDefaultCredentials = value
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event SubmitErrorCompleted As SubmitErrorCompletedEventHandler
    
    Public Event SearchResolutionsCompleted As SearchResolutionsCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SubmitError", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SubmitError(ByVal ErrorMes As ErrorMessage) As String
        ' Invoke serializes the ErrorMessage as the request body and blocks until the reply
        ' arrives; a SOAP fault surfaces as an exception from Invoke, and results(0) holds the
        ' operation's return value.
        Dim results() As Object = Me.Invoke("SubmitError", New Object() {ErrorMes})
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub SubmitErrorAsync(ByVal ErrorMes As ErrorMessage)
        ' Passes Nothing as the user state, so the completed event carries no caller token.
        Me.SubmitErrorAsync(ErrorMes, Nothing)
    End Sub
    
    Public Overloads Sub SubmitErrorAsync(ByVal ErrorMes As ErrorMessage, ByVal userState As Object)
        If (Me.SubmitErrorOperationCompleted Is Nothing) Then
            Me.SubmitErrorOperationCompleted = AddressOf Me.OnSubmitErrorOperationCompleted
        End If
        ' userState comes back in the event args and is the key that CancelAsync uses to find this
        ' pending call.
        Me.InvokeAsync("SubmitError", New Object() {ErrorMes}, Me.SubmitErrorOperationCompleted, userState)
    End Sub
    
    Private Sub OnSubmitErrorOperationCompleted(ByVal arg As Object)
        ' SubmitErrorCompletedEvent is the hidden delegate field VB creates for the event; with no
        ' handlers attached, the outcome is dropped without being examined.
        If (Not (Me.SubmitErrorCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Errors and cancellation are not thrown here; they are stored in the event args and
            ' surface only when a handler reads Result.
            RaiseEvent SubmitErrorCompleted(Me, New SubmitErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SearchResolutions", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SearchResolutions(ByVal SearchMes As Search) As System.Data.DataTable
        Dim results() As Object = Me.Invoke("SearchResolutions", New Object() {SearchMes})
        ' If the reply carries no table, results(0) is Nothing and Nothing is returned.
        Return CType(results(0),System.Data.DataTable)
    End Function
    
    Public Overloads Sub SearchResolutionsAsync(ByVal SearchMes As Search)
        Me.SearchResolutionsAsync(SearchMes, Nothing)
    End Sub
    
    Public Overloads Sub SearchResolutionsAsync(ByVal SearchMes As Search, ByVal userState As Object)
        If (Me.SearchResolutionsOperationCompleted Is Nothing) Then
            Me.SearchResolutionsOperationCompleted = AddressOf Me.OnSearchResolutionsOperationCompleted
        End If
        Me.InvokeAsync("SearchResolutions", New Object() {SearchMes}, Me.SearchResolutionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnSearchResolutionsOperationCompleted(ByVal arg As Object)
        ' Same pattern as the SubmitError handler: nothing is raised unless a handler is attached.
        If (Not (Me.SearchResolutionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SearchResolutionsCompleted(Me, New SearchResolutionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Cancels the outstanding call that was started with the same userState object.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        ' Nothing or an empty string counts as not local, and the Uri constructor below is not
        ' reached.
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' New Uri throws UriFormatException for a relative or malformed string, so a bad URL fails
        ' here, in the constructor or in the Url setter.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

''' <summary>
''' Request body for SubmitError: each public property becomes an XML element named after it;
''' strings left as Nothing are omitted by XmlSerializer, while TimeLogged and IsTrial are always
''' written, as DateTime.MinValue and False if never set.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class ErrorMessage
    
    Private productField As String
    
    Private timeLoggedField As Date
    
    Private emailField As String
    
    Private errorReportField As String
    
    Private licenseInfoField As String
    
    Private isTrialField As Boolean
    
    Private editionField As String
    
    Private registeredToField As String
    
    Private serialNumberField As String
    
    Private diagnosticInfoField As String
    
    Private applicationVersionField As String
    
    Private errorTypeField As String
    
    Private errorMessage1Field As String
    
    Private errorStackTraceField As String
    
    Private currentDirectoryField As String
    
    Private workingSetField As String
    
    Private oSVersionField As String
    
    Private ipField As String
    
    Private errorCodeField As String
    
    Private feedBackField As String
    
    Private loadedAssembliesField As String
    
    Private oSBitnessField As String
    
    ''' <summary>
    ''' Memory figures, like WorkingSet, are plain strings, so their units and format are whatever
    ''' the sender puts in.
    ''' </summary>
    Private totalPhysicalMemField As String
    
    Private totalFreePhysicalMemField As String
    
    Private oSVersionNumberField As String
    
    Public Property Product() As String
        Get
            Return Me.productField
        End Get
        Set
            Me.productField = value
        End Set
    End Property
    
    Public Property TimeLogged() As Date
        Get
            Return Me.timeLoggedField
        End Get
        Set
            Me.timeLoggedField = value
        End Set
    End Property
    
    Public Property Email() As String
        Get
            Return Me.emailField
        End Get
        Set
            Me.emailField = value
        End Set
    End Property
    
    Public Property ErrorReport() As String
        Get
            Return Me.errorReportField
        End Get
        Set
            Me.errorReportField = value
        End Set
    End Property
    
    Public Property LicenseInfo() As String
        Get
            Return Me.licenseInfoField
        End Get
        Set
            Me.licenseInfoField = value
        End Set
    End Property
    
    Public Property IsTrial() As Boolean
        Get
            Return Me.isTrialField
        End Get
        Set
            Me.isTrialField = value
        End Set
    End Property
    
    Public Property Edition() As String
        Get
            Return Me.editionField
        End Get
        Set
            Me.editionField = value
        End Set
    End Property
    
    Public Property RegisteredTo() As String
        Get
            Return Me.registeredToField
        End Get
        Set
            Me.registeredToField = value
        End Set
    End Property
    
    Public Property SerialNumber() As String
        Get
            Return Me.serialNumberField
        End Get
        Set
            Me.serialNumberField = value
        End Set
    End Property
    
    Public Property DiagnosticInfo() As String
        Get
            Return Me.diagnosticInfoField
        End Get
        Set
            Me.diagnosticInfoField = value
        End Set
    End Property
    
    Public Property ApplicationVersion() As String
        Get
            Return Me.applicationVersionField
        End Get
        Set
            Me.applicationVersionField = value
        End Set
    End Property
    
    Public Property ErrorType() As String
        Get
            Return Me.errorTypeField
        End Get
        Set
            Me.errorTypeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' VB forbids a member named like its enclosing class, so the property is ErrorMessage1 and
    ''' this attribute restores the element name ErrorMessage.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ErrorMessage")>  _
    Public Property ErrorMessage1() As String
        Get
            Return Me.errorMessage1Field
        End Get
        Set
            Me.errorMessage1Field = value
        End Set
    End Property
    
    Public Property ErrorStackTrace() As String
        Get
            Return Me.errorStackTraceField
        End Get
        Set
            Me.errorStackTraceField = value
        End Set
    End Property
    
    Public Property CurrentDirectory() As String
        Get
            Return Me.currentDirectoryField
        End Get
        Set
            Me.currentDirectoryField = value
        End Set
    End Property
    
    Public Property WorkingSet() As String
        Get
            Return Me.workingSetField
        End Get
        Set
            Me.workingSetField = value
        End Set
    End Property
    
    Public Property OSVersion() As String
        Get
            Return Me.oSVersionField
        End Get
        Set
            Me.oSVersionField = value
        End Set
    End Property
    
    Public Property IP() As String
        Get
            Return Me.ipField
        End Get
        Set
            Me.ipField = value
        End Set
    End Property
    
    Public Property ErrorCode() As String
        Get
            Return Me.errorCodeField
        End Get
        Set
            Me.errorCodeField = value
        End Set
    End Property
    
    Public Property FeedBack() As String
        Get
            Return Me.feedBackField
        End Get
        Set
            Me.feedBackField = value
        End Set
    End Property
    
    Public Property LoadedAssemblies() As String
        Get
            Return Me.loadedAssembliesField
        End Get
        Set
            Me.loadedAssembliesField = value
        End Set
    End Property
    
    Public Property OSBitness() As String
        Get
            Return Me.oSBitnessField
        End Get
        Set
            Me.oSBitnessField = value
        End Set
    End Property
    
    Public Property TotalPhysicalMem() As String
        Get
            Return Me.totalPhysicalMemField
        End Get
        Set
            Me.totalPhysicalMemField = value
        End Set
    End Property
    
    Public Property TotalFreePhysicalMem() As String
        Get
            Return Me.totalFreePhysicalMemField
        End Get
        Set
            Me.totalFreePhysicalMemField = value
        End Set
    End Property
    
    Public Property OSVersionNumber() As String
        Get
            Return Me.oSVersionNumberField
        End Get
        Set
            Me.oSVersionNumberField = value
        End Set
    End Property
End Class

''' <summary>
''' Request body for SearchResolutions, carrying three string criteria; unset criteria are omitted
''' from the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
Public Class Search
    
    Private productField As String
    
    Private errorNameField As String
    
    Private errorMessageField As String
    
    Public Property Product() As String
        Get
            Return Me.productField
        End Get
        Set
            Me.productField = value
        End Set
    End Property
    
    Public Property ErrorName() As String
        Get
            Return Me.errorNameField
        End Get
        Set
            Me.errorNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The name is allowed here because the class is Search, and it serializes as an ErrorMessage
    ''' element unrelated to the ErrorMessage type.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return Me.errorMessageField
        End Get
        Set
            Me.errorMessageField = value
        End Set
    End Property
End Class

''' <summary>
''' The constructor is Friend, so only this assembly's completion handlers create these args.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SubmitErrorCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' RaiseExceptionIfNecessary throws TargetInvocationException wrapping Error when the
            ' call failed, or InvalidOperationException when it was cancelled, so check Error and
            ' Cancelled before reading Result.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SearchResolutionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As System.Data.DataTable
        Get
            Me.RaiseExceptionIfNecessary
            ' Same guard as SubmitErrorCompletedEventArgs.Result, then the first result is cast to
            ' DataTable.
            Return CType(Me.results(0),System.Data.DataTable)
        End Get
    End Property
End Class

''' <summary>
''' Handler signatures for the two Completed events; sender is the ErrorReport proxy that raised
''' them.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
Public Delegate Sub SubmitErrorCompletedEventHandler(ByVal sender As Object, ByVal e As SubmitErrorCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")>  _
Public Delegate Sub SearchResolutionsCompletedEventHandler(ByVal sender As Object, ByVal e As SearchResolutionsCompletedEventArgs)
End Namespace
