' Defines a DevExpress combo box whose text cannot be typed into and whose null value shows as
' blank, together with the repository item that holds those settings. Both shared constructors
' call Register, which adds an EditorClassInfo tying one editor name to the editor, repository
' item, view-info and painter types.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Public Class DisabledComboBoxEdit
    Inherits ComboBoxEdit

    Shared Sub New()
        DisabledComboBoxRepositoryEdit.Register()
    End Sub

    Public Sub New()
        MyBase.new()
    End Sub

    Public Overrides ReadOnly Property EditorTypeName() As String
        Get
            ' Same text as DisabledComboBoxRepositoryEdit.EditorName, the key that Register uses.
            Return "DisabledComboBoxRepositoryEdit"
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Shadows ReadOnly Property Properties() As DisabledComboBoxRepositoryEdit
        Get
            ' TryCast gives Nothing if the base properties object is another repository type.
            Return (TryCast(MyBase.Properties, DisabledComboBoxRepositoryEdit))
        End Get
    End Property

End Class

<DevExpress.XtraEditors.Registrator.UserRepositoryItem("Register")> _
Public Class DisabledComboBoxRepositoryEdit
    Inherits RepositoryItemComboBox

    Friend Const EditorName As String = "DisabledComboBoxRepositoryEdit"

    Shared Sub New()
        Register()
    End Sub

    Public Sub New()
    End Sub

    Public Shared Sub Register()
        DevExpress.XtraEditors.Registrator.EditorRegistrationInfo.Default.Editors.Add( _
        New DevExpress.XtraEditors.Registrator.EditorClassInfo(EditorName, GetType(DisabledComboBoxEdit), _
            GetType(DisabledComboBoxRepositoryEdit), _
            GetType(DevExpress.XtraEditors.ViewInfo.ComboBoxViewInfo), _
            New DevExpress.XtraEditors.Drawing.ButtonEditPainter(), _
            True))
    End Sub

    Public Overrides ReadOnly Property EditorTypeName() As String
        Get
            Return EditorName
        End Get
    End Property

    ''' <summary>
    ''' The getter ignores any stored value and reports DisableTextEditor, while the setter still
    ''' stores into the base.
    ''' </summary>
    Public Overrides Property TextEditStyle() As TextEditStyles
        Get
            Return TextEditStyles.DisableTextEditor
        End Get
        Set(ByVal value As TextEditStyles)
            MyBase.TextEditStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Reports an empty string whatever was set, so a null value displays blank.
    ''' </summary>
    Public Overrides Property NullText() As String
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)
            MyBase.NullText = value
        End Set
    End Property

End Class
