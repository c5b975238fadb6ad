''' <summary>
''' FooterControl shows a message label plus edition, upgrade, explain and help links, and each
''' click hands a stored URL to Process.Start, which opens it with the system's default handler. The
''' URL properties hold the targets, which the host can replace before the user clicks.
''' ShowExplainLink places the explain link right after the edition link, so it should run once that
''' link's size is final. SharedImageList, also in this file, publishes folder icon indexes to
''' ControlsHelper when constructed.
''' </summary>
Public Class FooterControl

    Private _helpLinkURL As String = String.Empty
    Private _editionLinkUrl As String = "http://www.vendor.example/pages/?id=taskfactory&ver=1.3.1.0"
    Private _upgradeLinkUrl As String = "http://www.vendor.example/pages/?id=taskfactory-buy&ver=1.3.1.0"

    ''' <summary>
    ''' Text is redirected to the message label, so setting the control's Text changes what the
    ''' footer displays.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me.lblMsg.Text
        End Get
        Set(ByVal value As String)
            Me.lblMsg.Text = value
        End Set
    End Property
    Public Property HelpLinkURL() As String
        Get
            Return Me._helpLinkURL
        End Get
        Set(ByVal value As String)
            Me._helpLinkURL = value
        End Set
    End Property

    Public Property EditionLinkUrl() As String
        Get
            Return Me._editionLinkUrl
        End Get
        Set(ByVal value As String)
            Me._editionLinkUrl = value
        End Set
    End Property
    Public Property UpgradeLinkUrl() As String
        Get
            Return Me._upgradeLinkUrl
        End Get
        Set(ByVal value As String)
            Me._upgradeLinkUrl = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the designer's link1 so callers can change its text or visibility; ShowExplainLink
    ''' reads its position through this property.
    ''' </summary>
    Public ReadOnly Property EditionLink() As LinkLabel
        Get
            Return Me.link1
        End Get
    End Property
    Public ReadOnly Property UpgradeLink() As LinkLabel
        Get
            Return Me.link2
        End Get
    End Property
    Public Sub ShowExplainLink(ByVal showLink As Boolean)
        If (showLink) Then
            ' Left plus Width puts the explain link flush against the edition link's right edge;
            ' for example, Left 10 and Width 80 give 90.
            Me.ExplainLink.Left = Me.EditionLink.Left + Me.EditionLink.Width
            Me.ExplainLink.Visible = True
        Else
            Me.ExplainLink.Visible = False
        End If
    End Sub
    Private Sub link2_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles link2.LinkClicked
        Try
            ' An empty or Nothing URL makes the click do nothing instead of starting a process.
            If (Not String.IsNullOrEmpty(UpgradeLinkUrl)) Then
                Dim browser As Process = Process.Start(UpgradeLinkUrl)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub link1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles link1.LinkClicked
        Try
            If (Not String.IsNullOrEmpty(EditionLinkUrl)) Then
                Dim browser As Process = Process.Start(EditionLinkUrl)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ExplainLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ExplainLink.LinkClicked
        Try
            Dim browser As Process = Process.Start("http://www.vendor.example/help/taskfactory/scr/communityedition_bids_only.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        ' The field starts as an empty string, so until the host sets a URL the button shows this
        ' information message.
        If (Me.HelpLinkURL.Length = 0) Then
            MessageHandler.ShowMessage("Video help is not available. Please visit http://www.vendor.example/ for more help.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Else
            Try
                Dim browser As Process = Process.Start(Me.HelpLinkURL)
            Catch ex As Exception

            End Try

        End If
    End Sub

End Class
Public Class SharedImageList

    ''' <summary>
    ''' After construction, ControlsHelper holds the folder icon indexes, so code using them needs
    ''' an instance created first; IndexOfKey yields -1 for a missing key.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'controls related image indexes
        ControlsHelper.ImgIdx_ClosedFolder = Me.ImageList_16x16.Images.IndexOfKey("closedfolder")
        ControlsHelper.ImgIdx_OpenFolder = Me.ImageList_16x16.Images.IndexOfKey("openfolder")
    End Sub

End Class
