' Designer half of a partial Windows Forms user control. It declares DevExpress labels, lookups, a
' check box, a memo box and two numeric up-down boxes, plus panels and repository items, all with
' WithEvents so handlers can attach. Dispose tears down the designer's component container before
' the base cleanup. A private region holds state for SSIS pipeline metadata, connections,
' variables, three expression field lists, a copied expression column and several flags, together
' with two public events and two public fields.
#Region " Imports "
Imports ZENMEFEN.ExpressionEngine
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms.ComboBox
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.ComponentModel.Design
Imports DevExpress.XtraEditors.DXErrorProvider
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is only disposed on an explicit Dispose call, not from the finalizer path,
        ' and the Nothing check covers a control whose designer never created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call always runs, whatever the value of disposing, so the UserControl's own
        ' cleanup still happens.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemLookUpEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents upDownMaxWarnings As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbErrorOptions As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents cmbDataTruncateOptions As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents RepositoryItemLookUpEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents SendRowsMatchingOutputCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtPortDesc As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlPortDescription As System.Windows.Forms.Panel
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents upDownMaxErrorsToSkip As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

#Region " Private Member "
    ''' <summary>
    ''' These fields have no initializers, so the references start as Nothing and the Boolean flags
    ''' start as False.
    ''' </summary>
    Private mDirtyFlag As Boolean
    Private mConnections As Connections
    Private mVariables As Variables
    Private mMetaData As IDTSComponentMetaData100
    Private mDesignTimeComponent As CManagedComponentWrapper
    Private mDestinationMetaDataTable As DataTable
    Private mServiceProvider As IServiceProvider
    Private mTaskHost As TaskHost

    ''' <summary>
    ''' All three lists hold ExpressionFieldInfo items and start as Nothing, so each one must be
    ''' created before anything is added to it.
    ''' </summary>
    Private _inColList As List(Of ExpressionFieldInfo)
    Private _inVarList As List(Of ExpressionFieldInfo)
    Private _inConnList As List(Of ExpressionFieldInfo)

    Private _ExpressionMode As ExpressionMode

    ''' <summary>
    ''' Public events can only be raised with RaiseEvent from inside this class. Outside code can
    ''' only add or remove handlers.
    ''' </summary>
    Public Event OnOKClicked As OnOKClickedEventHandler
    Public Event OnCancelClicked As OnCancelClickedEventHandler

    ''' <summary>
    ''' These are public fields, not properties, so callers can read or overwrite them directly and
    ''' the control gets no notice of the change.
    ''' </summary>
    Public DialogResult As DialogResult
    Public editor As ExpressionEditor

    Private _actionDropdownReloadNeeded As Boolean

    Private _CopiedExpression As ExpressionColumn

    Private _EnableSimpleView As Boolean
    Private _DisableAddNew As Boolean
#End Region


End Class
