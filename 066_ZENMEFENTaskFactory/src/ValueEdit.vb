Imports DevExpress.XtraEditors
''' <summary>
''' This is a user control that is designed so that it can pick the control type that will work best for the
''' value that it will store. For instance, it can pick a Calculator Edit Box for number values, date
''' chooser for Date values, check box for True/False values, etc. Additionally, it can combo box with
''' specified values if needed.
''' </summary>
''' <remarks></remarks>
Public Class ValueEdit

    Private _oValue As Object

    Private _oEditControl As Control

    ''' <summary>
    ''' The underlying data type of that this control currently contains.
    ''' </summary>
    ''' <remarks>If needed, then this data type can be used to restore the value to it's proper type
    ''' when calling the GetTypedValue function.
    ''' 
    ''' This design allows the value to be edited on this control, while still allowing for the 
    ''' underlying data to be properly maintained during the editting process.  
    ''' </remarks>
    Public DataType As String

    ''' <summary>
    ''' The constructor builds a memo editor at once, so GetValue and ErrorText have an editor to
    ''' work on before the first SetValue call. DataType stays Nothing here.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetValue("", TypeCode.String)
    End Sub

    ''' <summary>
    ''' Set or retrieves the ErrorText
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ErrorText() As String
        Get
            If _oEditControl Is Nothing Then Return ""
            ' Every editor SetValue creates derives from BaseEdit, so this cast holds for all of
            ' them.
            Return CType(_oEditControl, DevExpress.XtraEditors.BaseEdit).ErrorText
        End Get
        Set(value As String)
            If _oEditControl IsNot Nothing Then
                CType(_oEditControl, DevExpress.XtraEditors.BaseEdit).ErrorText = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Set's the value for this control.  This will reset the control to the correct edit control type
    ''' that can best handle the underlying value type.
    ''' </summary>
    ''' <param name="oVal"></param>
    ''' <param name="sDataType"></param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal oVal As Object, ByVal sDataType As String, Optional ByVal LookupValues As String = "", Optional ByVal LookupSap As String = "|",
                         Optional ByVal PasswordChar As String = "", Optional ByVal IsLookupReadOnly As Boolean = False)

        Dim typCode As TypeCode = GetTypeCodeFromTypeName(sDataType)

        ' The type name is stored so that GetTypedValue can convert the edited value back to this
        ' type.
        Me.DataType = sDataType
        SetValue(oVal, typCode, LookupValues, LookupSap, PasswordChar, IsLookupReadOnly)

    End Sub

    ''' <summary>
    ''' This function retranslates the value currently stored in the control to it's original DataType
    ''' 
    ''' This would be used when the control is still editting a value and you want to translate that
    ''' value to it's proper DataType.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTypedValue() As Object
        ' Only the string overload of SetValue sets DataType. In VB, Nothing compares equal to "",
        ' so values set through the TypeCode overload come back unconverted.
        If DataType <> "" Then
            Return GetTypedValue(GetValue, DataType)
        Else
            Return GetValue()
        End If
    End Function

    Public Shared Function GetTypeCodeFromTypeName(sTypeName As String) As TypeCode
        Dim typCode As TypeCode

        ' Matching needs the full type name but ignores case. Any other name maps to String; for
        ' example, "system.int32" gives Int32, but "Int32" gives String.
        Select Case sTypeName.ToUpper
            Case "SYSTEM.BOOLEAN" 'System.Boolean
                typCode = TypeCode.Boolean
            Case "SYSTEM.BYTE" 'System.Byte
                typCode = TypeCode.Byte
            Case "SYSTEM.CHAR" 'System.Char
                typCode = TypeCode.Char
            Case "SYSTEM.DATETIME" 'System.DateTime
                typCode = TypeCode.DateTime
            Case "SYSTEM.DBNULL" 'System.DBNull
                typCode = TypeCode.DBNull
            Case "SYSTEM.DECIMAL" 'System.Decimal
                typCode = TypeCode.Decimal
            Case "SYSTEM.DOUBLE" 'System.Double
                typCode = TypeCode.Double
            Case "SYSTEM.EMPTY" 'System.Empty
                typCode = TypeCode.Empty
            Case "SYSTEM.INT16" 'System.Int16
                typCode = TypeCode.Int16
            Case "SYSTEM.INT32" 'System.Int32
                typCode = TypeCode.Int32
            Case "SYSTEM.INT64" 'System.Int64
                typCode = TypeCode.Int64
            Case "SYSTEM.OBJECT" 'System.Object
                typCode = TypeCode.Object
            Case "SYSTEM.SBYTE" 'System.SByte
                typCode = TypeCode.SByte
            Case "SYSTEM.SINGLE" 'System.Single
                typCode = TypeCode.Single
            Case "SYSTEM.STRING" 'System.String
                typCode = TypeCode.String
            Case "SYSTEM.UINT16" 'System.UInt16
                typCode = TypeCode.UInt16
            Case "SYSTEM.UINT32" 'System.UInt32
                typCode = TypeCode.UInt32
            Case "SYSTEM.UINT64" 'System.UInt64
                typCode = TypeCode.UInt64
            Case Else
                typCode = TypeCode.String
        End Select

        Return typCode
    End Function

    ''' <summary>
    ''' This function converts the value to the type desired by the type name.
    ''' This is used by the GetTypedValue function
    ''' </summary>
    ''' <param name="sTypeName"></param>
    ''' <remarks></remarks>
    Public Shared Function GetTypedValue(oVal As Object, sTypeName As String) As Object
        ' There is no Object case, so "System.Object" returns the value as a string. DBNull and
        ' Empty ignore oVal.
        Select Case sTypeName.ToUpper
            Case "SYSTEM.BOOLEAN" 'System.Boolean
                Return Convert.ToBoolean(oVal)
            Case "SYSTEM.BYTE" 'System.Byte
                Return Convert.ToByte(oVal)
            Case "SYSTEM.CHAR" 'System.Char
                Return Convert.ToChar(oVal)
            Case "SYSTEM.DATETIME" 'System.DateTime
                If String.IsNullOrEmpty(Convert.ToString(oVal)) Then Return Nothing
                Return Convert.ToDateTime(oVal)
            Case "SYSTEM.DBNULL" 'System.DBNull
                Return DBNull.Value
            Case "SYSTEM.DECIMAL" 'System.Decimal
                Return Convert.ToDecimal(oVal)
            Case "SYSTEM.DOUBLE" 'System.Double
                Return Convert.ToDouble(oVal)
            Case "SYSTEM.EMPTY" 'System.Empty
                Return Nothing
            Case "SYSTEM.INT16" 'System.Int16
                Return Convert.ToInt16(oVal)
            Case "SYSTEM.INT32" 'System.Int32
                Return Convert.ToInt32(oVal)
            Case "SYSTEM.INT64" 'System.Int64
                Return Convert.ToInt64(oVal)
            Case "SYSTEM.SBYTE" 'System.SByte
                Return Convert.ToSByte(oVal)
            Case "SYSTEM.SINGLE" 'System.Single
                Return Convert.ToSingle(oVal)
            Case "SYSTEM.STRING" 'System.String
                Return Convert.ToString(oVal)
            Case "SYSTEM.UINT16" 'System.UInt16
                Return Convert.ToUInt16(oVal)
            Case "SYSTEM.UINT32" 'System.UInt32
                Return Convert.ToUInt32(oVal)
            Case "SYSTEM.UINT64" 'System.UInt64
                Return Convert.ToUInt64(oVal)
            Case Else
                Return Convert.ToString(oVal)
        End Select
    End Function

    ''' <summary>
    ''' Returns the actual value of the control after editting; without being delimited to a string.
    ''' If the control is a date control, then it will return a date value.  If the control
    ''' is a check box, then it will return a boolean value.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValue() As Object

        If _oEditControl Is Nothing Then Return Nothing

        ' ComboBoxEdit, MemoEdit and CalcEdit derive from TextEdit, so they must be tested before
        ' the TextEdit branch.
        If TypeOf _oEditControl Is ComboBoxEdit Then

            Dim cbo As ComboBoxEdit = CType(_oEditControl, ComboBoxEdit)

            ' When no list item is selected, the text in the editor is returned.
            If cbo.SelectedItem Is Nothing Then
                Return cbo.Text
            Else
                Return cbo.SelectedItem
            End If

        ElseIf TypeOf _oEditControl Is CheckEdit Then

            Return CType(_oEditControl, DevExpress.XtraEditors.CheckEdit).Checked

        ElseIf TypeOf _oEditControl Is MemoEdit Then

            Return CType(_oEditControl, DevExpress.XtraEditors.MemoEdit).Text

        ElseIf TypeOf _oEditControl Is CalcEdit Then

            ' CalcEdit.Value is Decimal, so every numeric type comes back as Decimal until
            ' GetTypedValue converts it.
            Return CType(_oEditControl, DevExpress.XtraEditors.CalcEdit).Value

        ElseIf TypeOf _oEditControl Is TextEdit Then

            Return CType(_oEditControl, DevExpress.XtraEditors.TextEdit).Text

        ElseIf TypeOf _oEditControl Is RadioGroup Then

            Return CType(_oEditControl, DevExpress.XtraEditors.RadioGroup).EditValue

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' This is read only when SetValue builds the editor. Set it before calling SetValue, because
    ''' changing it later does not rebuild the editor.
    ''' </summary>
    Private _bUseRadioForBoolean As Boolean = False

    ''' <summary>
    ''' Set to true that the control should use two radio buttons to represent
    ''' the True and False value, otherwise a check box will be used.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UseRadioForBoolean() As Boolean
        Get
            Return _bUseRadioForBoolean
        End Get
        Set(value As Boolean)
            _bUseRadioForBoolean = value
        End Set
    End Property

    Public Sub SetValue(ByVal oVal As Object, ByVal iDataTypeCode As TypeCode, Optional ByVal LookupValues As String = "", Optional ByVal LookupSap As String = "|",
                         Optional ByVal PasswordChar As String = "", Optional ByVal IsLookupReadOnly As Boolean = False)

        If _oEditControl IsNot Nothing Then
            _oEditControl.Dispose()
        End If

        ' Each call replaces the editor entirely. The old one is disposed and removed first so
        ' that only one child editor is ever hosted.
        Controls.Clear()

        Dim ctl As Control

        ' Byte, SByte, Char, Object, DBNull and Empty are not listed, so they fall through to the
        ' lookup, password or memo editors.
        Select Case iDataTypeCode
            Case TypeCode.Boolean
                If _bUseRadioForBoolean Then

                    ctl = New DevExpress.XtraEditors.RadioGroup

                    Dim rg As RadioGroup = CType(ctl, RadioGroup)

                    Try


                        rg.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(False, "False"))
                        rg.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(True, "True"))

                        ' If oVal cannot convert, the exception is swallowed and neither radio
                        ' button is selected.
                        If oVal IsNot Nothing Then rg.EditValue = CBool(oVal)

                    Catch ex As Exception

                    End Try


                Else

                    ctl = New DevExpress.XtraEditors.CheckEdit

                    ctl.Text = ""

                    Try
                        ' If oVal cannot convert, the box stays unchecked.
                        If oVal IsNot Nothing Then CType(ctl, DevExpress.XtraEditors.CheckEdit).Checked = Convert.ToBoolean(oVal)
                    Catch ex As Exception

                    End Try


                End If
            Case TypeCode.Decimal, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Double
                ctl = New DevExpress.XtraEditors.CalcEdit()
                Try
                    ' A non-numeric oVal leaves the calculator at its default value.
                    If oVal IsNot Nothing Then CType(ctl, DevExpress.XtraEditors.CalcEdit).Value = CDec(oVal)
                Catch ex As Exception

                End Try

            Case TypeCode.DateTime
                ctl = New DevExpress.XtraEditors.DateEdit()
                Try
                    ' If oVal cannot convert, the date editor keeps its default date.
                    If oVal IsNot Nothing Then CType(ctl, DevExpress.XtraEditors.DateEdit).DateTime = Convert.ToDateTime(oVal)
                Catch ex As Exception

                End Try
            Case Else
                ' Lookup values take priority over PasswordChar when both are given.
                If Not String.IsNullOrEmpty(LookupValues) Then
                    ctl = New DevExpress.XtraEditors.ComboBoxEdit
                    ' When lookup values are given, oVal must not be Nothing, because ToString is
                    ' called on it outside any Try.
                    LoadCombo(CType(ctl, DevExpress.XtraEditors.ComboBoxEdit), LookupValues, LookupSap, oVal.ToString)

                    ' With the text editor disabled, only list items can be picked. Otherwise
                    ' oVal's text is shown even if it is not in the list.
                    If IsLookupReadOnly Then
                        CType(ctl, DevExpress.XtraEditors.ComboBoxEdit).Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                    Else
                        ctl.Text = oVal.ToString
                    End If
                    CType(ctl, DevExpress.XtraEditors.ComboBoxEdit).Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat

                ElseIf Not String.IsNullOrEmpty(PasswordChar) Then
                    ctl = New DevExpress.XtraEditors.TextEdit()
                    ' PasswordChar must be exactly one character. Convert.ToChar throws on a
                    ' longer string, and this line is outside the Try.
                    CType(ctl, DevExpress.XtraEditors.TextEdit).Properties.PasswordChar = Convert.ToChar(PasswordChar)
                    Try
                        If oVal IsNot Nothing Then CType(ctl, DevExpress.XtraEditors.TextEdit).Text = oVal.ToString
                    Catch ex As Exception

                    End Try
                Else

                    ctl = New DevExpress.XtraEditors.MemoEdit()
                    Try
                        If oVal IsNot Nothing Then CType(ctl, DevExpress.XtraEditors.MemoEdit).Text = oVal
                    Catch ex As Exception

                    End Try
                End If
        End Select

        ctl.Dock = DockStyle.Fill
        ctl.Location = New Point(0, 0)
        ctl.Visible = True
        Me.Controls.Add(ctl)

        ' Keeping the reference lets the next SetValue dispose this editor and lets GetValue read
        ' from it.
        _oEditControl = ctl

    End Sub

    Private Sub LoadCombo(ByVal cboImport As ComboBoxEdit, ByVal CSV As String, ByVal Sap As String, ByVal Selection As String)

        ' Every character of Sap acts as a separator, and empty fields are kept. For example,
        ' "A||B" with "|" gives three items: "A", "" and "B".
        Dim FieldArray() As String = CSV.Split(Sap.ToCharArray)

        Dim index As Integer
        Dim Field As String

        cboImport.Properties.Items.Clear()

        For Each Field In FieldArray
            index = cboImport.Properties.Items.Add(Field)

            If Not String.IsNullOrEmpty(Selection) Then
                ' The match ignores case. If the selection text appears more than once, the last
                ' match stays selected.
                If Field.ToUpper = Selection.ToUpper Then
                    cboImport.SelectedIndex = index
                End If
            End If
        Next
    End Sub


End Class
