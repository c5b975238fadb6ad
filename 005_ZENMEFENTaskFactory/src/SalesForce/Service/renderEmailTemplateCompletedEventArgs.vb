' Carries the result of an asynchronous renderEmailTemplate call to event handlers. Reading Result
' on a failed or cancelled call throws instead of returning data.
Option Strict Off
Option Explicit On

Namespace SalesForce.Service
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class renderEmailTemplateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The error, cancel flag and user state go to the base class, which exposes them as
            ' Error, Cancelled and UserState.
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
End Namespace
