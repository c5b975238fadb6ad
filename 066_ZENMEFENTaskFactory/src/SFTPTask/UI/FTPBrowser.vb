Imports GarbeNix.TaskFactory140
Imports GarbeNix.Common
Imports System.IO

Namespace SFTPTask.UI
''' <summary>
''' Modal picker over an SFTP connection; after an OK close, SelectedPath holds the chosen remote
''' file or folder as a forward-slash path.
''' </summary>
Public Class FTPBrowser

    Public Enum BrowserTypeEnum
        Files_And_Folders = 1
        Folders_Only = 2
    End Enum

    Const CurrentDir As String = "."
    Const ParentDir As String = ".."
    Const ForwardSlash As String = "/"
#Region "Member Variables"

    Private _connection As SFTPConnectionManager.SFTPConnection
    Private _FileName As String = String.Empty
    Private _SelectedPath As String = String.Empty
    Private _browserMode As BrowserTypeEnum = BrowserTypeEnum.Files_And_Folders
    Private _openedConnection As Boolean = False

    ''' <summary>
    ''' Stays empty until CloseForm runs, so a cancelled dialog returns an empty string.
    ''' </summary>
    Public ReadOnly Property SelectedPath() As String
        Get
            Return _SelectedPath
        End Get
    End Property

#End Region 'This region is for member variables

    Public Sub New(ByVal connection As SFTPConnectionManager.SFTPConnection, ByVal initialPath As String, ByVal browserMode As BrowserTypeEnum)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Try
            ' Skin setup is cosmetic, so any failure is swallowed and the dialog still opens.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        Catch ex As Exception

        End Try

        'Setup the initial connection
        setupConnection(connection)

        ' Path.GetDirectoryName gives back-slashes, so "/data/in/a.csv" becomes "\data\in" and is
        ' turned back into "/data/in".
        If IO.Path.HasExtension(initialPath) Then
            initialPath = Path.GetDirectoryName(initialPath).Replace("\", "/")
        End If

        'set the initial working path
        SetWorkingPath(initialPath)

        ' Set before Load fires, so the first listing already honours the mode.
        _browserMode = browserMode
    End Sub

    Private Sub setupConnection(ByVal conn As SFTPConnectionManager.SFTPConnection)
        Me._connection = conn
        If Not _connection Is Nothing Then
            If Not _connection.IsConnected Then
                _connection.Connect()
                _openedConnection = True
            End If
        End If
    End Sub

    Private Sub updateDisplayInfo()
        Dim ext = "Browsing: " & _connection.Host
        ' Keeps the caption near 80 characters: with a 10-character host, "Browsing: " plus the
        ' host is 20, leaving the last 60 characters of the path.
        Dim numberOfBlanks As Int32 = (80) - Len(ext)
        Me.GroupControl1.Text = "Browsing: " & _connection.Host & " " & Strings.Right(_connection.WorkingDirectory, numberOfBlanks)
    End Sub

    Private Sub FTPBrowser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'set the directory listing
            SetDirectoryListing(String.Empty)
        Catch ex As Exception
            'message
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub FTPBrowser_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A session opened by the browser is closed however the dialog ends.
        If _openedConnection AndAlso Not _connection Is Nothing AndAlso _connection.IsConnected Then
            _connection.Disconnect()
        End If
    End Sub

    ''' <summary>
    ''' Initializes the working directory to the path passed in.
    ''' It requires an absoulte or relative path.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Public Sub SetWorkingPath(path As String)
        'set the working directory
        If String.IsNullOrEmpty(path) Then
            'if path is null or empty there is nothing to do
            Return
        End If

        'if the directory exists then change the working directory
        If (_connection.DoesRemoteDirectoryExist(path)) Then
            'change directory
            _connection.ChangeRemoteDirectory(path)
            'reset the file name
            _FileName = String.Empty
        ElseIf (_connection.DoesRemoteFileExist(path)) Then
            'this is a filename and the working directory is ....
            Dim deque As Stack(Of String) = New Stack(Of String)(path.Split(ForwardSlash.ToCharArray(), StringSplitOptions.RemoveEmptyEntries))
            ' The last segment is the file name; a Stack enumerates top-first, so Reverse restores
            ' folder order.
            Dim filename As String = deque.Pop()
            _FileName = filename
            ' "/a/b/c.txt" gives "c.txt" and "/a/b"; a file at the root gives "/".
            Dim newPath As String = String.Join(ForwardSlash, deque.Reverse().ToArray).Insert(0, ForwardSlash)
            If _connection.DoesRemoteDirectoryExist(newPath) Then
                _connection.ChangeRemoteDirectory(newPath)
            End If

        Else
            'reset the file name
            _FileName = String.Empty
        End If
    End Sub

    Private Sub SetDirectoryListing(ByVal path As String)
        ' An empty path lists the current working directory without moving.
        If (path.Length > 0) Then
            _connection.ChangeRemoteDirectory(path)
        End If

        BrowserImageList.Items.Clear()
        Dim list As List(Of SFTP.FTPFile) = _connection.GetDirectoryListing("").ToList()

        'Add the directories and links first
        Dim currentDirectory = list.Where(Function(file) file.IsDirectory = True OrElse file.IsLink = True).ToList()

        ' At the root ".." is removed so the user cannot climb higher; elsewhere it is added if
        ' the server omitted it.
        If _connection.WorkingDirectory = ForwardSlash OrElse String.IsNullOrEmpty(_connection.WorkingDirectory) Then
            ' at the root always remove the parent directory
            Dim parentDirEntry = currentDirectory.FirstOrDefault(Function(file) file.FileName = ParentDir)
            If Not parentDirEntry Is Nothing Then
                currentDirectory.Remove(parentDirEntry)
            End If
        Else
            If (Not currentDirectory.Any(Function(file) file.FileName = ParentDir)) Then
                currentDirectory.Add(New SFTP.FTPFile(ParentDir, True, False, 0))
            End If
        End If
        ' FTPFile doubles as the comparer that orders the entries.
        currentDirectory.Sort(New SFTP.FTPFile)

        ' Image index 1 is the folder icon and 0 the file icon, matching ImageList1's keys.
        currentDirectory.ForEach(Sub(file) BrowserImageList.Items.Add(file, 1))

        If _browserMode = BrowserTypeEnum.Files_And_Folders Then


            ' Second add all files
            Dim files = list.Where(Function(file) file.IsDirectory = False AndAlso file.IsLink = False).ToList()

            files.Sort(New SFTP.FTPFile)
            files.ForEach(Sub(file) BrowserImageList.Items.Add(file, 0))

            'Loop thru the files and set the selectd item
            SetSelectedFileListIndex()
        End If
        updateDisplayInfo()
    End Sub

    Private Sub SetSelectedFileListIndex()
        If Not String.IsNullOrEmpty(_FileName) Then
            'Loop thru the list items and try to select the one that matches the current filename
            For Each item As DevExpress.XtraEditors.Controls.ImageListBoxItem In BrowserImageList.Items
                Dim file As SFTP.FTPFile = DirectCast(item.Value, SFTP.FTPFile)
                If Not file Is Nothing And file.FileName = _FileName Then
                    'this is the one
                    BrowserImageList.SelectedItem = item
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub BrowserListBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowserImageList.DoubleClick
        Dim Selectedval As String = Convert.ToString(BrowserImageList.SelectedValue)

        Select Case (Selectedval)
            Case String.Empty

            Case CurrentDir
                _FileName = String.Empty
                CloseForm()

            Case Else
                _FileName = String.Empty
                'Check to see if we are above the removable root and set dir listing
                If Not (Selectedval = ParentDir AndAlso _connection.WorkingDirectory = ForwardSlash) Then
                    'if the new path isn't the removable root then open it
                    If _connection.DoesRemoteDirectoryExist(Selectedval) Then
                        ' Selectedval is a name relative to the working directory.
                        SetDirectoryListing(Selectedval)
                    Else
                        ' Anything not reported as a directory is taken as the chosen file.
                        Dim filename = Selectedval
                        _FileName = filename
                        CloseForm()
                    End If

                End If
        End Select
    End Sub

#Region "Button Click Event"

    Private Sub CloseForm()
        ' "/" plus "a.txt" gives "/a.txt"; "/data" plus "a.txt" gives "/data/a.txt"; "/data" with
        ' no name gives "/data".
        Dim lastOccurance = _connection.WorkingDirectory.LastIndexOf(ForwardSlash)
        If lastOccurance <> -1 AndAlso lastOccurance = _connection.WorkingDirectory.Length - 1 Then
            _SelectedPath = _connection.WorkingDirectory & _FileName
        Else
            If (String.IsNullOrEmpty(_FileName)) Then
                _SelectedPath = _connection.WorkingDirectory
            Else
                _SelectedPath = _connection.WorkingDirectory & ForwardSlash & _FileName
            End If
        End If

        'Close the connection
        _connection.Disconnect()
        ' Setting DialogResult closes the modal form; Cancel closes through its button, and
        ' FTPBrowser_FormClosed then disconnects a session the browser opened.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Dim Selectedval As String = Convert.ToString(BrowserImageList.SelectedValue)

        Select Case Selectedval
            Case String.Empty
                NoSelected()
                Return

            ' ".." cannot be chosen, only "." or a named entry.
            Case ParentDir
                NoSelected()
                Return

            Case CurrentDir
                _FileName = String.Empty
                CloseForm()
                Return
            Case Else
                ' A folder selected here is returned as a path too, joined to the working
                ' directory.
                _FileName = Selectedval
                CloseForm()
        End Select

    End Sub

#End Region 'This region is for Button Click events

    Private Sub NoSelected()
        Dim result As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show(Me.Owner, "Please select a file or folder.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub


End Class
End Namespace
