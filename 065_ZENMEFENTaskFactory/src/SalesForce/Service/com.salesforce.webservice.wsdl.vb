' Each class below carries the outcome of one asynchronous web-service call to the handler of its
' completion event. The constructor hands the exception, cancellation flag and user state to
' AsyncCompletedEventArgs and keeps the untyped result array. Result first calls
' RaiseExceptionIfNecessary, so a failed or cancelled call throws instead of returning data. Only
' after that check does Result cast element 0 of the array to the operation's typed result.
' Handlers should therefore test Error and Cancelled before reading Result, and whoever builds the
' args must put the typed value in slot 0.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace SalesForce.Service
''' <summary>
''' DebuggerStepThroughAttribute makes the debugger step over these members, and
''' DesignerCategoryAttribute("code") makes Visual Studio open the file in the code editor rather
''' than a designer; every args class below carries the same three attributes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class processCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    ''' <summary>
    ''' Untyped result array exactly as passed in; Result only ever reads element 0, and any further
    ''' elements go unused.
    ''' </summary>
    Private results() As Object

    ''' <summary>
    ''' Friend restricts construction to this assembly, and forwarding exception, cancelled and
    ''' userState to the base gives handlers the standard Error, Cancelled and UserState properties.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' Assigning an array copies only the reference, so later changes the caller makes to that
        ' array show through Result.
        Me.results = results
    End Sub

    '''<remarks/>
    Public ReadOnly Property Result() As ProcessResult()
        Get
            ' Checks before the cast: a non-null Error is rethrown wrapped in a
            ' TargetInvocationException, and a cancelled call raises InvalidOperationException, so
            ' results(0) is read only after a successful call.
            Me.RaiseExceptionIfNecessary
            ' Element 0 is cast to a ProcessResult array; a Nothing element gives Nothing, an
            ' element of another type raises InvalidCastException, and a Nothing results array
            ' raises NullReferenceException here.
            Return CType(Me.results(0), ProcessResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for a finished convertLead call; Result hands back a LeadConvertResult array from slot 0
''' after the same error and cancellation check.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class convertLeadCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As LeadConvertResult()
        Get
            ' Reading Result after a failed convertLead throws here, so a handler that only logs
            ' Error should not touch Result.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),LeadConvertResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for invalidateSessions; the payload in slot 0 is an InvalidateSessionsResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class invalidateSessionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As InvalidateSessionsResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),InvalidateSessionsResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for getDeleted; unlike the array-returning classes above, Result casts slot 0 to a single
''' GetDeletedResult object.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class getDeletedCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As GetDeletedResult
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 0 must hold a single object here; an array stored there would fail this cast
            ' with InvalidCastException.
            Return CType(Me.results(0),GetDeletedResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for getUpdated, again a single object rather than an array: GetUpdatedResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class getUpdatedCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As GetUpdatedResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),GetUpdatedResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for query; Result yields one QueryResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class queryCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As QueryResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),QueryResult)
        End Get
    End Property
End Class

''' <summary>
''' queryAll returns the same QueryResult type as query and queryMore, so one piece of handler code
''' can process all three results.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class queryAllCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As QueryResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),QueryResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for queryMore; its QueryResult is unwrapped exactly as for query and queryAll.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class queryMoreCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As QueryResult
        Get
            ' A cancelled queryMore raises InvalidOperationException here rather than returning
            ' Nothing.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),QueryResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for search; Result is a single SearchResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class searchCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As SearchResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),SearchResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for getServerTimestamp; Result is a single GetServerTimestampResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class getServerTimestampCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As GetServerTimestampResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),GetServerTimestampResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for setPassword; Result is a single SetPasswordResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class setPasswordCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As SetPasswordResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),SetPasswordResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for resetPassword; Result is a single ResetPasswordResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class resetPasswordCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As ResetPasswordResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),ResetPasswordResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for getUserInfo; Result is a single GetUserInfoResult.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class getUserInfoCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As GetUserInfoResult
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),GetUserInfoResult)
        End Get
    End Property
End Class

''' <summary>
''' Args for sendEmailMessage; Result is a SendEmailResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class sendEmailMessageCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As SendEmailResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),SendEmailResult())
        End Get
    End Property
End Class

''' <summary>
''' sendEmail yields the same SendEmailResult array type as sendEmailMessage, so both completions
''' can share result-handling code.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class sendEmailCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As SendEmailResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),SendEmailResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for renderEmailTemplate; Result is a RenderEmailTemplateResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class renderEmailTemplateCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As RenderEmailTemplateResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),RenderEmailTemplateResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for performQuickActions; Result is a PerformQuickActionResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class performQuickActionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As PerformQuickActionResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),PerformQuickActionResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for describeQuickActions; Result is a DescribeQuickActionResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class describeQuickActionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As DescribeQuickActionResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DescribeQuickActionResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for describeAvailableQuickActions; Result is a DescribeAvailableQuickActionResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class describeAvailableQuickActionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As DescribeAvailableQuickActionResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),DescribeAvailableQuickActionResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for retrieveQuickActionTemplates; Result is a QuickActionTemplateResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class retrieveQuickActionTemplatesCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As QuickActionTemplateResult()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),QuickActionTemplateResult())
        End Get
    End Property
End Class

''' <summary>
''' Args for describeNouns; Result is a DescribeNounResult array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class describeNounsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As DescribeNounResult()
        Get
            Me.RaiseExceptionIfNecessary
            ' As in every class above, a Nothing slot 0 passes the cast and reaches the handler as
            ' Nothing.
            Return CType(Me.results(0),DescribeNounResult())
        End Get
    End Property
End Class

End Namespace
