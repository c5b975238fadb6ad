' Pairs display text with a value for list and combo controls, orders ListView rows by one column
' or by check state, and shows information and error dialogs through XtraMessageBox.
' ShowErrorMessage works out a version string and passes the error to
' ErrorReporting.ExceptionDialog. If anything in that path throws, it falls back to
' ShowErrorMessageSimple, which flattens an exception and its inner exceptions into indented text
' through GetException. OutputColumnForPlaceholder adds a data type, an ID and an include flag to
' ColumnBase.
Imports DevExpress.XtraEditors
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

#Region "Generic List Classes"

''' <summary>
''' ToString returns Text, so a list control shows the text while code reads Value. Tag and
''' ControlItem are both NonSerialized and XmlIgnore, so binary and XML serialization carry only
''' Text and Value.
''' </summary>
<Serializable()>
Public Class ListItem
    Implements IComparable

    Private m_Value As Object
    Private m_Text As String
    <NonSerialized()>
    Private m_Tag As Object
    <NonSerialized()>
    Private m_ControlItem As Object

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(value As Object)
            m_Value = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property Tag() As Object
        Get
            Return m_Tag
        End Get
        Set(value As Object)
            m_Tag = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property ControlItem() As Object
        Get
            Return m_ControlItem
        End Get
        Set(value As Object)
            m_ControlItem = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pText As String, ByVal pValue As Object)
        Me.Text = pText
        Me.Value = pValue
    End Sub

    Public Sub New(ByVal pText As String, ByVal pValue As Object, ByVal pTag As String)
        Me.Text = pText
        Me.Value = pValue
        Me.Tag = pTag
    End Sub

    Public Sub New(ByVal pText As String, ByVal pValue As Object, ByVal pTag As Object, ByVal pControlItem As Object)
        Me.Text = pText
        Me.Value = pValue
        Me.Tag = pTag
        Me.ControlItem = pControlItem
    End Sub

    ''' <summary>
    ''' Copies Text, Value and ControlItem but leaves Tag as Nothing, whereas Clone also copies Tag.
    ''' </summary>
    Public Sub New(li As ListItem)
        Me.Text = li.Text
        Me.Value = li.Value
        Me.ControlItem = li.ControlItem
    End Sub

    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    ''' <summary>
    ''' The argument must be a ListItem or the cast throws. Ordering uses the culture-sensitive
    ''' String.Compare on Text, where a Nothing Text sorts before any string.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim li As ListItem = CType(obj, ListItem)
        Return String.Compare(Me.Text, li.Text)
    End Function

    Public Function Clone() As ListItem
        ' This is a shallow copy: Value, Tag and ControlItem still refer to the same objects as
        ' the source item.
        Return New ListItem(Me.Text, Me.Value) With {.ControlItem = Me.ControlItem, .Tag = Me.Tag}
    End Function
End Class

''' <summary>
''' A typed form of ListItem in which Value has type T. The copy constructor and Clone carry over
''' only Text and Value.
''' </summary>
<Serializable()>
Public Class GenericListItem(Of T)
    Private m_Value As T
    Private m_Text As String
    <NonSerialized()>
    Private m_Tag As Object
    <NonSerialized()>
    Private m_ControlItem As T

    Public Property Value() As T
        Get
            Return m_Value
        End Get
        Set(value As T)
            m_Value = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal pText As String, ByVal pValue As T)
        Me.Text = pText
        Me.Value = pValue
    End Sub

    Public Sub New(ByVal li As GenericListItem(Of T))
        Me.Text = li.Text
        Me.Value = li.Value
    End Sub

    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    Public Function Clone() As GenericListItem(Of T)
        Return New GenericListItem(Of T)(Me.Text, Me.Value)
    End Function
End Class

''' <summary>
''' Meant to be assigned as a ListView sorter, and is rebuilt with new arguments whenever the sort
''' column or direction changes.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer
    ''' <summary>
    ''' An index into SubItems, where 0 is the item's own text.
    ''' </summary>
    Private col As Integer
    Private m_SortOrder As SortOrder
    Private _bSortOncheCkstate As Boolean

    Public Sub New()
        Me.col = 0
        Me.m_SortOrder = SortOrder.Ascending
    End Sub
    Public Sub New(ByVal column As Integer, ByVal order As System.Windows.Forms.SortOrder, Optional bSortOncheCkstate As Boolean = False)
        Me.col = column
        Me.m_SortOrder = order
        _bSortOncheCkstate = bSortOncheCkstate
    End Sub


    ''' <summary>
    ''' In check-state mode the Boolean values are compared as the strings "False" and "True", so an
    ''' ascending sort puts unchecked rows first. In column mode, an item with fewer subitems than
    ''' col+1 makes SubItems(col) throw. Descending order negates the result: a row with "Apple"
    ''' against one with "Pear" gives a negative value, which becomes positive.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim iReturn As Integer = -1
        If _bSortOncheCkstate Then
            iReturn = String.Compare(CType(x, ListViewItem).Checked.ToString, CType(y, ListViewItem).Checked.ToString)
        Else
            iReturn = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        End If
        If Me.m_SortOrder = SortOrder.Descending Then
            iReturn *= -1
        End If
        Return iReturn
    End Function
End Class

#End Region

Public Class MessageHandler

    Public Shared Function ShowMessage(ByVal prompt As String, Optional ByVal title As String = "Information", _
                                       Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                       Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Information, _
                                       Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As DialogResult
        ' Returns the button the user clicked, so callers that pass YesNo or OKCancel can branch
        ' on the result.
        Return XtraMessageBox.Show(owner, prompt, title, buttons, icon)
    End Function
    Public Shared Sub ShowErrorMessage(ByVal prompt As Object, Optional ByVal title As String = "Error", _
                                        Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing, Optional ByVal bLogToFile As Boolean = False)
        Try
            Dim sCallStack As String = ""
            Dim sEmailTitle As String
            Dim sEmailBody As String
            Dim bAddErrorODButton As Boolean = False
            sEmailTitle = ""
            sEmailBody = ""

            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            Dim versiontext As String = Nothing

            ' The version falls back in three steps: the file's ProductVersion, then its
            ' FileVersion, then the assembly's own version number when neither is set.
            If assembly.Location IsNot Nothing Then
                ' Check for the product version first:
                If FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion IsNot Nothing Then
                    versiontext = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion
                ElseIf FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion IsNot Nothing Then
                    versiontext = FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion
                End If
            End If

            If versiontext Is Nothing Then
                versiontext = assembly.GetName.Version.ToString
            End If

            Call ErrorReporting.ExceptionDialog.ShowException(New ErrorReporting.ExceptionArgs(prompt, title, "Task Factory", versiontext, sCallStack, bAddErrorODButton, sEmailTitle, sEmailBody))
        Catch ex As Exception
            ShowErrorMessageSimple(prompt, False, title, Nothing)
        End Try


    End Sub
    Public Shared Sub ShowErrorMessageSimple(ByVal prompt As Object, Optional bLogToFile As Boolean = False, Optional ByVal title As String = "Error", Optional ByVal Owner As System.Windows.Forms.IWin32Window = Nothing)
        Try
            ' Failures here are swallowed, because this is the last fallback and there is nowhere
            ' left to report them.
            Dim sShowErrorsMessage As String = GetException(prompt)
            XtraMessageBox.Show(Owner, sShowErrorsMessage, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For an exception, returns each message in the inner chain on its own line, indented three
    ''' more spaces per level. For example, "A" wrapping "B" wrapping "C" gives "A", then "   B",
    ''' then "      C". Nothing gives an empty string, and any other object gives its ToString.
    ''' </summary>
    Public Shared Function GetException(ByVal prompt As Object) As String
        If TypeOf prompt Is Exception Then
            Dim ex As Exception = CType(prompt, Exception)
            Dim sException As String = ex.Message
            Dim level As Integer
            Do Until ex.InnerException Is Nothing
                level += 1
                ex = ex.InnerException
                If ex Is Nothing Then Exit Do
                sException &= vbCrLf & Space((level * 3)) & ex.Message
            Loop
            Return sException

        Else
            If prompt Is Nothing Then
                Return ""
            End If
            Return prompt.ToString
        End If


    End Function

    ''' <summary>
    ''' Builds a readable call path and returns whatever it collected before an exception, or an
    ''' empty string if it failed at once.
    ''' </summary>
    Private Shared Function GetCallStack(Optional ByVal bShowAllLevels As Boolean = False) As String
        Dim sReturn As String = ""
        Try
            If bShowAllLevels Then
                Dim st As New StackTrace()
                ' Get the top stack frame
                Dim i As Int32
                Dim iFrameCount As Int32 = st.FrameCount
                ' Walks frame indexes from the deepest down to 1, relative to this method, so the
                ' outermost caller comes first and each entry is joined with "->". A frame with no
                ' method is skipped, and the line number is 0 when no symbols are available.
                For i = iFrameCount To 1 Step -1
                    Dim sf As StackFrame = New StackFrame(i, True)

                    Dim mb As Reflection.MethodBase = sf.GetMethod
                    If Not mb Is Nothing Then
                        If i = iFrameCount Then
                            sReturn = mb.DeclaringType.Name & "." & mb.Name & "(" & sf.GetFileLineNumber & ")"
                        Else
                            sReturn &= "->" & mb.DeclaringType.Name & "." & mb.Name & "(" & sf.GetFileLineNumber & ")"
                        End If
                    End If
                Next
            Else
                Dim st As New StackTrace()

                Dim i As Int32 = 0
                ' Frame 0 is this method itself and is skipped. Frame 1 starts the text, and each
                ' outer frame goes on a new line indented two more spaces.
                For Each sc As StackFrame In st.GetFrames
                    If i > 0 Then
                        If i = 1 Then
                            sReturn = sc.GetMethod.DeclaringType.Name & "." & sc.GetMethod.Name
                        Else
                            sReturn &= vbCrLf & Space((i * 2)) & sc.GetMethod.DeclaringType.Name & "." & sc.GetMethod.Name
                        End If
                    End If
                    i += 1
                Next
            End If
        Catch ex As Exception

        End Try

        Return sReturn
    End Function

End Class

''' <summary>
''' Binary serialization of this class also requires its base class, ColumnBase, to be serializable.
''' </summary>
<Serializable()> _
Public Class OutputColumnForPlaceholder
    Inherits ColumnBase


    Public Property ExpressionDataType As Enums.DataTypeEnum
    Public Property ID As Integer
    Public Property Include As Boolean
End Class
