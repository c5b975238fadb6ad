' Shows a modal remote browser over an SFTPConnection so the user can pick a file or folder path.
' The constructor connects if the session is closed and remembers that it opened it. It then moves
' the remote working directory to the initial path. Load fills the list through LoadImageBox, and
' each double-click on a folder calls it again after changing directory. Double-click or OK builds
' SelectedPath from the working directory and the chosen name, then disconnects and closes with
' OK. FormClosed also disconnects a session the browser opened itself.
Imports System.IO
Imports ZENMEFEN.TaskFactory.SFTP
Imports ZENMEFEN.TaskFactory.SFTPConnectionManager
Imports DevExpress.XtraEditors

Namespace SFTPTask.UI
Public Class FTPBrowser

    ''' <summary>
    ''' Choosing the "." entry selects the current directory itself, while ".." is the
    ''' parent-directory entry.
    ''' </summary>
    Private Const Dot As String = "."
    Private Const Ellipsis As String = ".."
    Private Const ForwardSlash = "/"
    '**************************************************************************************************************
    'Private variables
    Private _connection As SFTPConnection
    Private _currentFileName As String = String.Empty
    Private _selectedPath As String = String.Empty
    Private _browserMode As BrowserTypeEnum = BrowserTypeEnum.Files_And_Folders
    ''' <summary>
    ''' True only when this form called Connect, so FormClosed disconnects only sessions it opened.
    ''' </summary>
    Private _openedConnection As Boolean = False

    Public ReadOnly Property SelectedPath() As String
        Get
            Return _selectedPath
        End Get
    End Property

    Public Sub New(ByVal connection As SFTPConnection, ByVal initialPath As String, ByVal browserMode As BrowserTypeEnum)
        InitializeComponent()
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
        InitializeConnection(connection)

        ' A path with an extension is taken as a file and cut to its folder, with backslashes
        ' turned into slashes, e.g. "/data/in/a.csv" becomes "/data/in".
        If Path.HasExtension(initialPath) Then
            initialPath = Path.GetDirectoryName(initialPath).Replace("\", ForwardSlash)
        End If
        InitializeBrowser(initialPath)
        ' Set before Load runs, so the first LoadImageBox call already uses the chosen mode.
        _browserMode = browserMode
    End Sub

    Private Sub InitializeConnection(ByVal connection As SFTPConnection)

        _connection = connection
        If Not _connection Is Nothing Then
            If Not _connection.IsConnected Then
                _connection.Connect()
                _openedConnection = True
            End If
        End If
    End Sub

    Private Sub UpdateBrowsingText()
        Dim browser As String = "Browsing: " & _connection.Host
        ' Keeps the caption near 80 characters by showing only the tail of the working directory;
        ' with host "srv" the prefix is 13 characters, so at most the last 67 characters of the
        ' path appear.
        Dim maxLen As Integer = 80 - Len(browser)
        Me.GroupControl1.Text = "Browsing: " & _connection.Host & " " & Strings.Right(_connection.WorkingDirectory, maxLen)
    End Sub

    Private Sub FTPBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' An empty directory lists the current working directory without changing it.
            LoadImageBox(String.Empty)
        Catch ex As Exception
            ' Listing failures are shown in a message box instead of stopping the form from
            ' opening.
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub FTPBrowser_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' A session opened by the browser is closed however the dialog ends.
        If _openedConnection AndAlso Not _connection Is Nothing AndAlso _connection.IsConnected Then
            _connection.Disconnect()
        End If
    End Sub

    Private Sub InitializeBrowser(ByVal initialPath As String)
        If Not String.IsNullOrEmpty(initialPath) Then
            If Me._connection.DoesRemoteDirectoryExist(initialPath) Then
                Me._connection.ChangeRemoteDirectory(initialPath)
                Me._currentFileName = String.Empty
            ElseIf Me._connection.DoesRemoteFileExist(initialPath) Then
                ' Splits a file path into segments. The last segment becomes the file to
                ' preselect, and the rest are rejoined behind a leading slash, e.g.
                ' "/data/in/report" gives "report" and "/data/in".
                Dim stack As New Stack(Of String)(initialPath.Split(ForwardSlash.ToCharArray, StringSplitOptions.RemoveEmptyEntries))
                Me._currentFileName = stack.Pop()
                Dim folder As String = String.Join(ForwardSlash, stack.Reverse.ToArray()).Insert(0, ForwardSlash)
                If Me._connection.DoesRemoteDirectoryExist(folder) Then
                    Me._connection.ChangeRemoteDirectory(folder)
                End If
            Else
                Me._currentFileName = String.Empty
            End If
        End If
    End Sub

    Private Sub LoadImageBox(ByVal directory As String)
        If directory.Length > 0 Then
            Me._connection.ChangeRemoteDirectory(directory)
        End If

        BrowserImageList.Items.Clear()

        ' Lists the working directory by passing an empty path; links count as folders below.
        Dim list As List(Of FTPFile) = Me._connection.GetDirectoryListing("").ToList()
        Dim folders As List(Of FTPFile) = list.Where(Function(item) item.IsDirectory OrElse item.IsLink).ToList()
        ' At the root any ".." entry is dropped; elsewhere one is added if the server did not list
        ' it, so the user can always go up.
        If Me._connection.WorkingDirectory = ForwardSlash OrElse String.IsNullOrEmpty(Me._connection.WorkingDirectory) Then
            Dim ellipsisFolder As FTPFile = folders.FirstOrDefault(Function(folder) folder.FileName = Ellipsis)
            If Not ellipsisFolder Is Nothing Then
                folders.Remove(ellipsisFolder)
            End If
        Else
            If Not folders.Any(Function(folder) folder.FileName = Ellipsis) Then
                folders.Add(New FTPFile(Ellipsis, True, False, 0))
            End If
        End If
        ' FTPFile also serves as the comparer that orders the entries.
        folders.Sort(New FTPFile())

        ' Folders use image index 1 and come before files, which use index 0.
        folders.ForEach(Sub(folder) Me.BrowserImageList.Items.Add(folder, 1))

        ' In Folders_Only mode files are never listed and nothing is preselected.
        If _browserMode = BrowserTypeEnum.Files_And_Folders Then
            Dim files As List(Of FTPFile) = list.Where(Function(item) Not item.IsDirectory AndAlso Not item.IsLink).ToList()
            files.Sort(New FTPFile())

            files.ForEach(Sub(file) Me.BrowserImageList.Items.Add(file, 0))

            SelectCurrentFile()
        End If

        UpdateBrowsingText()
    End Sub

    Private Sub SelectCurrentFile()
        If Not String.IsNullOrEmpty(Me._currentFileName) Then
            Dim item As DevExpress.XtraEditors.Controls.ImageListBoxItem
            For Each item In Me.BrowserImageList.Items
                Dim file As FTPFile = CType(item.Value, FTPFile)
                ' The first entry whose name equals the remembered file name is selected.
                If Not file Is Nothing And file.FileName = Me._currentFileName Then
                    Me.BrowserImageList.SelectedItem = item
                    Return
                End If
            Next
        End If
    End Sub

    Private Sub BrowserImageList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowserImageList.DoubleClick
        ' Convert.ToString gives an empty string when nothing is selected, which the first case
        ' ignores.
        Dim selectedItem As String = Convert.ToString(Me.BrowserImageList.SelectedValue)

        Select Case selectedItem
            Case String.Empty         'Blank area in the list user double clicked on
            Case Dot         'Select a file in the current location
                Me._currentFileName = String.Empty
                SetSelectedPathAndClose()

            Case Else
                Me._currentFileName = String.Empty

                ' ".." at the root is ignored, leaving the list as it is.
                If selectedItem = Ellipsis AndAlso _connection.WorkingDirectory = ForwardSlash Then Exit Sub

                ' A name that exists as a remote directory is opened; any other name is treated as
                ' a file and returned.
                If Me._connection.DoesRemoteDirectoryExist(selectedItem) Then
                    LoadImageBox(selectedItem)
                Else
                    Me._currentFileName = selectedItem
                    SetSelectedPathAndClose()
                End If
        End Select
    End Sub

    Private Sub SetSelectedPathAndClose()
        ' If the working directory ends in "/", as the root does, the name is appended directly.
        ' Otherwise a slash is inserted, e.g. "/data" with "a.csv" gives "/data/a.csv". With no
        ' name the directory itself is returned.
        Dim index As Integer = Me._connection.WorkingDirectory.LastIndexOf(ForwardSlash)
        If index <> -1 AndAlso index = Me._connection.WorkingDirectory.Length - 1 Then
            Me._selectedPath = Me._connection.WorkingDirectory & Me._currentFileName      'Multiple '/' on last index
        Else
            If String.IsNullOrEmpty(Me._currentFileName) Then
                Me._selectedPath = Me._connection.WorkingDirectory 'WorkingDirectory holds remote file path
            Else
                Me._selectedPath = Me._connection.WorkingDirectory & ForwardSlash & Me._currentFileName      'One '/' on last index
            End If
        End If
        ' Setting DialogResult after disconnecting closes the modal form with OK.
        Me._connection.Disconnect()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Dim selectedItem As String = Convert.ToString(Me.BrowserImageList.SelectedValue)

        Select Case selectedItem
            ' An empty selection or ".." cannot be returned, so a warning is shown and the form
            ' stays open.
            Case String.Empty
                ShowSelectionWarning()
            Case Ellipsis
                ShowSelectionWarning()
            Case Dot
                Me._currentFileName = String.Empty
                SetSelectedPathAndClose()
            ' Unlike a double-click, OK returns a selected folder's path instead of opening it.
            Case Else
                Me._currentFileName = selectedItem
                SetSelectedPathAndClose()
        End Select
    End Sub

    Private Sub ShowSelectionWarning()
        XtraMessageBox.Show(Me.Owner, "Please select a file or folder.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Files_And_Folders lists files and folders; Folders_Only hides files.
    ''' </summary>
    Public Enum BrowserTypeEnum
        Files_And_Folders = 1
        Folders_Only = 2
    End Enum

End Class
End Namespace
