Imports Microsoft.VisualBasic
Imports System

Namespace SalesForceDestination
''' <summary>
''' Holds the last reported state of one bulk load batch. Both values are plain strings with no
''' checks, and they stay Nothing until assigned.
''' </summary>
Public Class BatchStatus
    ''' <summary>
    ''' Gets or sets the state.
    ''' </summary>
    ''' <value>
    ''' The state of the batch.
    ''' </value>
    Public Property State() As String
        Get
            Return m_State
        End Get
        Set
            m_State = Value
        End Set
    End Property
    Private m_State As String
    ''' <summary>
    ''' Gets or sets the state message.
    ''' </summary>
    ''' <value>
    ''' The current state message.
    ''' </value>
    Public Property StateMessage() As String
        Get
            Return m_StateMessage
        End Get
        Set
            m_StateMessage = Value
        End Set
    End Property
    Private m_StateMessage As String
End Class
End Namespace
