' Hosts one DevExpress editor whose kind is chosen from a data type and optional lookup or
' password settings, and reads the value back either raw or converted to that type. Each SetValue
' call disposes the current editor and builds a new one: the string overload maps a full type name
' such as "System.Int32" to a TypeCode and records it in DataType, then the TypeCode overload
' creates the control. GetValue reads whichever editor is current. GetTypedValue passes that raw
' value through the shared converter using DataType.
Imports DevExpress.XtraEditors

Public Class ValueEdit
    Private _Value As Object
    Private _EditControl As System.Windows.Forms.Control
    Public DataType As String

    Public Property ErrorText As String
        Get
            ' There is no editor only before the first SetValue, so the text reads as empty.
            If _EditControl Is Nothing Then
                Return ""
            End If
            ' The cast relies on _EditControl always holding an editor that SetValue built.
            Return CType(_EditControl, BaseEdit).ErrorText
        End Get
        Set(ByVal value As String)
            ' With no editor the text is dropped. Error text is also lost whenever SetValue
            ' replaces the editor, so set it after building.
            If _EditControl Is Nothing Then
            Else
                CType(_EditControl, BaseEdit).ErrorText = value
            End If
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' The TypeCode overload leaves DataType unset, so GetTypedValue returns the raw editor
        ' value until the string overload is called.
        SetValue("", TypeCode.String)
    End Sub

    Public Sub SetValue(ByVal oVal As Object, ByVal sDataType As String, Optional ByVal LookupValues As String = "", Optional ByVal LookupSap As String = "|", Optional ByVal PasswordChar As String = "", Optional ByVal IsLookupReadOnly As Boolean = False)
        Dim iDataTypeCode As TypeCode
        ' Example: SetValue("42", "System.Int32") builds a calculator editor holding 42.
        ' GetTypedValue later turns its Decimal 42 back into an Integer 42.
        iDataTypeCode = GetTypeCodeFromTypeName(sDataType)
        DataType = sDataType
        SetValue(oVal, iDataTypeCode, LookupValues, LookupSap, PasswordChar, IsLookupReadOnly)
    End Sub
    Public Function GetTypedValue() As Object
        ' When DataType is empty, the raw editor value is returned: a string, Boolean, Decimal or
        ' selected item.
        If Not String.IsNullOrEmpty(Me.DataType) Then
            Return GetTypedValue(GetValue, Me.DataType)
        End If
        Return GetValue()
    End Function

    ''' <summary>
    ''' Matching ignores case but needs the full "System." name. "Int32" alone falls to String. A
    ''' Nothing name throws on ToUpper.
    ''' </summary>
    Public Shared Function GetTypeCodeFromTypeName(ByVal sTypeName As String) As TypeCode
        Dim iDataTypeCode As TypeCode
        Select Case sTypeName.ToUpper
            Case "SYSTEM.BOOLEAN"
                iDataTypeCode = TypeCode.Boolean
            Case "SYSTEM.BYTE"
                iDataTypeCode = TypeCode.Byte
            Case "SYSTEM.CHAR"
                iDataTypeCode = TypeCode.Char
            Case "SYSTEM.DATETIME"
                iDataTypeCode = TypeCode.DateTime
            Case "SYSTEM.DBNULL"
                iDataTypeCode = TypeCode.DBNull
            Case "SYSTEM.DECIMAL"
                iDataTypeCode = TypeCode.Decimal
            Case "SYSTEM.DOUBLE"
                iDataTypeCode = TypeCode.Double
            Case "SYSTEM.EMPTY"
                iDataTypeCode = TypeCode.Empty
            Case "SYSTEM.INT16"
                iDataTypeCode = TypeCode.Int16
            Case "SYSTEM.INT32"
                iDataTypeCode = TypeCode.Int32
            Case "SYSTEM.INT64"
                iDataTypeCode = TypeCode.Int64
            Case "SYSTEM.OBJECT"
                iDataTypeCode = TypeCode.Object
            Case "SYSTEM.SBYTE"
                iDataTypeCode = TypeCode.SByte
            Case "SYSTEM.SINGLE"
                iDataTypeCode = TypeCode.Single
            Case "SYSTEM.STRING"
                iDataTypeCode = TypeCode.String
            Case "SYSTEM.UINT16"
                iDataTypeCode = TypeCode.UInt16
            Case "SYSTEM.UINT32"
                iDataTypeCode = TypeCode.UInt32
            Case "SYSTEM.UINT64"
                iDataTypeCode = TypeCode.UInt64
            Case Else
                iDataTypeCode = TypeCode.String
        End Select
        Return iDataTypeCode
    End Function
    Public Shared Function GetTypedValue(ByVal oVal As Object, ByVal sTypeName As String) As Object
        Dim oReturn As Object
        ' There is no SYSTEM.OBJECT case, so an Object type name yields a string. Convert gives 0
        ' or False for Nothing, and throws on unparsable or out-of-range text. A date from Nothing
        ' or empty text gives Nothing.
        Select Case sTypeName.ToUpper
            Case "SYSTEM.BOOLEAN"
                oReturn = Convert.ToBoolean(oVal)
            Case "SYSTEM.BYTE"
                oReturn = Convert.ToByte(oVal)
            Case "SYSTEM.CHAR"
                oReturn = Convert.ToChar(oVal)
            Case "SYSTEM.DATETIME"
                If String.IsNullOrEmpty(Convert.ToString(oVal)) Then Return Nothing
                oReturn = Convert.ToDateTime(oVal)
            Case "SYSTEM.DBNULL"
                oReturn = DBNull.Value
            Case "SYSTEM.DECIMAL"
                oReturn = Convert.ToDecimal(oVal)
            Case "SYSTEM.DOUBLE"
                oReturn = Convert.ToDouble(oVal)
            Case "SYSTEM.EMPTY"
                oReturn = Nothing
            Case "SYSTEM.INT16"
                oReturn = Convert.ToInt16(oVal)
            Case "SYSTEM.INT32"
                oReturn = Convert.ToInt32(oVal)
            Case "SYSTEM.INT64"
                oReturn = Convert.ToInt64(oVal)
            Case "SYSTEM.SBYTE"
                oReturn = Convert.ToSByte(oVal)
            Case "SYSTEM.SINGLE"
                oReturn = Convert.ToSingle(oVal)
            Case "SYSTEM.STRING"
                oReturn = Convert.ToString(oVal)
            Case "SYSTEM.UINT16"
                oReturn = Convert.ToUInt16(oVal)
            Case "SYSTEM.UINT32"
                oReturn = Convert.ToUInt32(oVal)
            Case "SYSTEM.UINT64"
                oReturn = Convert.ToUInt64(oVal)
            Case Else
                oReturn = Convert.ToString(oVal)
        End Select
        Return oReturn
    End Function

    ''' <summary>
    ''' Type tests run from specific to general because ComboBoxEdit, MemoEdit and CalcEdit all
    ''' derive from TextEdit. A DateEdit is also a TextEdit, so a date comes back as its text and
    ''' only GetTypedValue turns it into a DateTime.
    ''' </summary>
    Public Function GetValue() As Object
        If _EditControl Is Nothing Then
            Return Nothing
        End If
        '''PROPERLY DEAL WITH LOOKUP LIST BUILT FROM TextEdit to Combo
        If TypeOf _EditControl Is ComboBoxEdit Then
            Dim ctlCB As ComboBoxEdit
            ctlCB = CType(_EditControl, ComboBoxEdit)
            ' No selected item means the user typed text that matches no list entry, so that text
            ' is returned.
            If ctlCB.SelectedItem Is Nothing Then
                Return ctlCB.Text
            End If
            Return ctlCB.SelectedItem
        ElseIf TypeOf _EditControl Is DevExpress.XtraEditors.CheckEdit Then
            Return CType(_EditControl, DevExpress.XtraEditors.CheckEdit).Checked
        ElseIf TypeOf _EditControl Is DevExpress.XtraEditors.MemoEdit Then
            Return CType(_EditControl, DevExpress.XtraEditors.MemoEdit).Text
        ElseIf TypeOf _EditControl Is CalcEdit Then
            Return CType(_EditControl, CalcEdit).Value
        ElseIf TypeOf _EditControl Is TextEdit Then
            Return CType(_EditControl, TextEdit).Text
        ElseIf TypeOf _EditControl Is RadioGroup Then
            Return CType(_EditControl, RadioGroup).EditValue
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Read only when SetValue builds a Boolean editor. Changing it later does not rebuild the
    ''' current one.
    ''' </summary>
    Private _UseRadioForBoolean As Boolean
    Public Property UseRadioForBoolean() As Boolean
        Get
            Return _UseRadioForBoolean
        End Get
        Set(ByVal value As Boolean)
            _UseRadioForBoolean = value
        End Set
    End Property

    Public Sub SetValue(ByVal oVal As Object, ByVal iDataTypeCode As TypeCode, Optional ByVal LookupValues As String = "", Optional ByVal LookupSap As String = "|", Optional ByVal PasswordChar As String = "", Optional ByVal IsLookupReadOnly As Boolean = False)
        ' The old editor is disposed and the host emptied first, so only one editor is ever shown
        ' and read.
        If _EditControl IsNot Nothing Then
            _EditControl.Dispose()
        End If
        Controls.Clear()
        Dim ctl As Control
        Select Case iDataTypeCode
            Case TypeCode.Boolean
                If _UseRadioForBoolean Then
                    ctl = New DevExpress.XtraEditors.RadioGroup
                    Dim rg As RadioGroup = ctl
                    Try
                        rg.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(False, "False"))
                        rg.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(True, "True"))
                        If Not oVal Is Nothing Then
                            ' A value that cannot be cast, such as "yes", is swallowed and leaves
                            ' neither item selected.
                            rg.EditValue = CType(oVal, Boolean)
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    ctl = New DevExpress.XtraEditors.CheckEdit
                    ctl.Text = ""
                    Dim chkCtl As CheckEdit = ctl
                    Try
                        If Not oVal Is Nothing Then
                            chkCtl.Checked = Convert.ToBoolean(oVal)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Case TypeCode.DateTime
                ctl = New DevExpress.XtraEditors.DateEdit
                Dim dateCtl As DateEdit = ctl
                Try
                    If Not oVal Is Nothing Then
                        dateCtl.DateTime = Convert.ToDateTime(oVal)
                    End If
                Catch ex As Exception

                End Try
            ' Byte, SByte and Char are not listed here, so they get a text editor. Their value
            ' comes back as text, and GetTypedValue converts it.
            Case TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Single
                ctl = New DevExpress.XtraEditors.CalcEdit
                Dim calcCtl As CalcEdit = ctl
                Try
                    If Not oVal Is Nothing Then
                        ' Text such as "12.5" is cast to Decimal. Text that cannot be parsed is
                        ' swallowed and leaves the editor at its default.
                        calcCtl.Value = CType(oVal, Decimal)
                    End If
                Catch ex As Exception

                End Try
            Case Else
                ' A lookup list takes priority over a password character. Object, DBNull, Empty
                ' and any unknown type also arrive in this branch.
                If Not String.IsNullOrEmpty(LookupValues) Then
                    ctl = New DevExpress.XtraEditors.ComboBoxEdit
                    Dim cbCtl As ComboBoxEdit = ctl
                    FillComboWithLookupValues(cbCtl, LookupValues, LookupSap, Convert.ToString(oVal))
                    ' Read-only lookups accept only list picks, so the value shows only if it
                    ' matched an entry. Editable lookups show the value even when it is not in the
                    ' list.
                    If IsLookupReadOnly Then
                        cbCtl.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                    Else
                        cbCtl.Text = Convert.ToString(oVal)
                    End If
                    cbCtl.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
                ElseIf Not String.IsNullOrEmpty(PasswordChar) Then
                    ctl = New DevExpress.XtraEditors.TextEdit
                    Dim textCtl As TextEdit = ctl
                    ' PasswordChar must be exactly one character. Convert.ToChar throws for any
                    ' other length, and this line sits outside the Try.
                    textCtl.Properties.PasswordChar = Convert.ToChar(PasswordChar)
                    Try
                        If Not oVal Is Nothing Then
                            textCtl.Text = oVal.ToString
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    ' Without lookup or password settings, text is edited in a multi-line memo.
                    ctl = New DevExpress.XtraEditors.MemoEdit
                    Dim textCtl As MemoEdit = ctl
                    Try
                        If Not oVal Is Nothing Then
                            textCtl.Text = CType(oVal, String)
                        End If
                    Catch ex As Exception

                    End Try
                End If
        End Select
        ' Docking with Fill makes the editor take the whole area of this control.
        ctl.Dock = Windows.Forms.DockStyle.Fill
        ctl.Location = New Point(0, 0)
        ctl.Visible = True
        Controls.Add(ctl)
        ' The field is assigned last, after the editor is added, so GetValue and ErrorText only
        ' ever see a fully built editor.
        _EditControl = ctl

    End Sub
    Private Sub FillComboWithLookupValues(ByVal ctl As ComboBoxEdit, ByVal LookupValues As String, ByVal LookupSap As String, ByVal sSelectedVal As String)
        ' Every character of LookupSap acts as a separator, so "|;" splits on either one. Empty
        ' entries are kept, so "a||b" yields three items. An empty LookupSap makes Split break on
        ' whitespace.
        Dim sVals() As String = LookupValues.Split(LookupSap.ToCharArray)
        ctl.Properties.Items.Clear()
        Dim sVal As String
        Dim iIndex As Int32
        For Each sVal In sVals
            iIndex = ctl.Properties.Items.Add(sVal)
            ' The match ignores case, and a later duplicate overrides an earlier one. Example:
            ' "Red|green|Blue" with "GREEN" selects index 1. An empty selected value selects
            ' nothing.
            If Not String.IsNullOrEmpty(sSelectedVal) AndAlso sVal.ToUpper = sSelectedVal.ToUpper Then
                ctl.SelectedIndex = iIndex
            End If
        Next
    End Sub
End Class
