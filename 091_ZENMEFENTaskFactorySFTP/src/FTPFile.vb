' Holds one remote directory listing entry: its name, whether it is a directory or a link, and its
' size. The values are set once by the four-argument constructor and exposed read-only. The class
' also works as its own comparer, so an instance made with the empty constructor can sort a list
' of entries by name.
Imports System.Collections.Generic

''' <summary>
''' Implementing IComparer on the entry type lets any instance, even a blank one, be passed to
''' List.Sort.
''' </summary>
Public Class FTPFile
    Implements IComparer(Of FTPFile)

    Private mFileName As String = String.Empty
    Private mIsDirectory As Boolean = False
    Private _isLink As Boolean = False
    Private mFileSize As Long = 0
    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property
    Public ReadOnly Property IsDirectory() As Boolean
        Get
            Return mIsDirectory
        End Get
    End Property
    Public ReadOnly Property IsLink() As Boolean
        Get
            Return _isLink
        End Get
    End Property

    Public ReadOnly Property FileSize As Long
        Get
            Return mFileSize
        End Get
    End Property

    ''' <summary>
    ''' FTP File.
    ''' </summary>
    ''' <param name="fileName">File name alone (not full path).</param>
    Public Sub New(ByVal fileName As String, ByVal isDirectory As Boolean, ByVal isLink As Boolean, ByVal fileSize As Long)
        Me.mFileName = fileName
        Me.mIsDirectory = isDirectory
        Me.mFileSize = fileSize
        Me._isLink = isLink
    End Sub

    Public Overrides Function ToString() As String
        Return Me.mFileName
    End Function

    ''' <summary>
    ''' Leaves the defaults: empty name, not a directory, not a link, size 0.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Uses String.CompareTo, a culture-sensitive comparison. A Nothing x, or an x whose FileName
    ''' is Nothing, throws NullReferenceException, while a Nothing y.FileName makes x sort after y.
    ''' </summary>
    Public Function Compare(ByVal x As FTPFile, ByVal y As FTPFile) As Integer Implements IComparer(Of FTPFile).Compare
        Return x.FileName.CompareTo(y.FileName)
    End Function
End Class
