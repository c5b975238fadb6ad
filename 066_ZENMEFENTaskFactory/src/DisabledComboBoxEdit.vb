' Defines a DevExpress combo box whose text cannot be typed and whose null text is always empty.
' The edit control and its repository item each register themselves with the DevExpress editor
' registry through shared constructors. The repository item overrides its setters so these two
' settings cannot be changed from the designer or from code.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Registrator
Public Class DisabledComboBoxEdit
    Inherits DevExpress.XtraEditors.ComboBoxEdit

    ''' <summary>
    ''' Running Register here means the editor name is registered before the first instance is
    ''' created, so a lookup by EditorTypeName resolves.
    ''' </summary>
    Shared Sub New()
        DisabledComboBoxRepositoryEdit.Register()
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property EditorTypeName() As String
        Get
            ' This must match EditorName on the repository item, because the registry pairs the
            ' two classes by this name.
            Return "DisabledComboBoxRepositoryEdit"
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Shadows ReadOnly Property Properties() As DisabledComboBoxRepositoryEdit
        Get
            ' Gives Nothing if the base Properties object is not the custom repository item.
            Return TryCast(MyBase.Properties, DisabledComboBoxRepositoryEdit)
        End Get
    End Property
End Class

<UserRepositoryItem("Register")> _
Public Class DisabledComboBoxRepositoryEdit
    Inherits RepositoryItemComboBox
#Region "Constructors"

    Shared Sub New()
        [Register]()
    End Sub
    Public Sub New()

    End Sub
#End Region

    Public Shared Sub Register()
        ' Maps the editor name to this edit class, its repository item, the standard combo box
        ' view info and a button-edit painter.
        DevExpress.XtraEditors.Registrator.EditorRegistrationInfo.Default.Editors.Add(New DevExpress.XtraEditors.Registrator.EditorClassInfo(DisabledComboBoxRepositoryEdit.EditorName, GetType(DisabledComboBoxEdit), GetType(DisabledComboBoxRepositoryEdit), GetType(DevExpress.XtraEditors.ViewInfo.ComboBoxViewInfo), New DevExpress.XtraEditors.Drawing.ButtonEditPainter(), True))
    End Sub

    Friend Const EditorName As String = "DisabledComboBoxRepositoryEdit"
    Public Overrides ReadOnly Property EditorTypeName() As String
        Get
            Return EditorName
        End Get
    End Property

    Public Overrides Property TextEditStyle() As Controls.TextEditStyles
        Get
            Return Controls.TextEditStyles.DisableTextEditor
        End Get
        Set(ByVal value As Controls.TextEditStyles)
            ' The incoming value is ignored, so text entry stays disabled.
            MyBase.TextEditStyle = Controls.TextEditStyles.DisableTextEditor
        End Set
    End Property

    Public Overrides Property NullText() As String
        Get
            Return String.Empty
        End Get
        Set(value As String)
            ' The incoming value is ignored, so an empty value shows blank instead of any
            ' placeholder text.
            MyBase.NullText = String.Empty
        End Set
    End Property
End Class
