' A footer control with a message label, three link labels and a help button, each of which hands
' a web address to Process.Start when clicked. Setting the control's Text writes to the message
' label. The host can change the edition and upgrade addresses, and can reach link1 and link2
' directly through EditionLink and UpgradeLink. ShowExplainLink places the explain link against
' the edition link's current position, so call it after that link is laid out.
Partial Public Class FooterControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' An empty value means no video help, and the help button then shows an information message
    ''' instead of opening anything.
    ''' </summary>
    Private mHelpLinkURL As String = String.Empty

    ''' <summary>
    ''' Default targets for link1 and link2; the EditionLinkUrl and UpgradeLinkUrl setters replace
    ''' them.
    ''' </summary>
    Private _BottomLinkURL1 As String = "http://www.vendor.example/pages/?id=taskfactory&ver=1.3.1.0"
    Private _BottomLinkURL2 As String = "http://www.vendor.example/pages/?id=taskfactory-buy&ver=1.3.1.0"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Overridden so the control's Text reads and writes the message label instead of the control
    ''' itself.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me.lblMsg.Text
        End Get
        Set(ByVal Value As String)
            Me.lblMsg.Text = Value
        End Set
    End Property

    Public Property HelpLinkURL() As String
        Get
            Return mHelpLinkURL
        End Get
        Set(ByVal Value As String)
            mHelpLinkURL = Value
        End Set
    End Property

    Public Property EditionLinkUrl() As String
        Get
            Return _BottomLinkURL1
        End Get
        Set(ByVal Value As String)
            _BottomLinkURL1 = Value
        End Set
    End Property

    Public Property UpgradeLinkUrl() As String
        Get
            Return _BottomLinkURL2
        End Get
        Set(ByVal Value As String)
            _BottomLinkURL2 = Value
        End Set
    End Property

    Public ReadOnly Property EditionLink() As LinkLabel
        Get
            Return link1
        End Get
    End Property

    Public ReadOnly Property UpgradeLink() As LinkLabel
        Get
            Return link2
        End Get
    End Property

    Public Sub ShowExplainLink(ByVal showLink As Boolean)
        If showLink Then
            ' Puts the explain link right after the edition link; for example, Left 10 and Width
            ' 80 gives Left 90. This is not recalculated if the edition link moves later.
            ExplainLink.Left = EditionLink.Left + EditionLink.Width
            ExplainLink.Visible = True
        Else
            ExplainLink.Visible = False
        End If
    End Sub

    Private Sub link2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles link2.LinkClicked
        Try
            ' A null or empty address makes the click do nothing, and a failed launch is caught
            ' and ignored.
            If Not String.IsNullOrEmpty(UpgradeLinkUrl) Then
                Process.Start(UpgradeLinkUrl)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub link1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles link1.LinkClicked
        Try
            If Not String.IsNullOrEmpty(EditionLinkUrl) Then
                Process.Start(EditionLinkUrl)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ExplainLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ExplainLink.LinkClicked
        Try
            Process.Start("http://www.vendor.example/help/taskfactory/scr/communityedition_bids_only.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        If HelpLinkURL.Length = 0 Then
            MessageHandler.ShowMessage("Video help is not available. Please visit http://www.vendor.example/ for more help.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If
        Try
            Process.Start(HelpLinkURL)
        Catch ex As Exception

        End Try
    End Sub
End Class
