Imports System.ComponentModel

Namespace FilePropertiesTask
''' <summary>
''' Each Properties_ class below holds one Shared array for one file property. Every Properties_Task
''' instance in the process reads the same array, so replacing an array changes the fallback for all
''' of them.
''' </summary>
Public Class Properties_FileName
    ''' <summary>
    ''' Assign this before reading Properties_Task.FileName while its field is unset, because the
    ''' getter reads Length with no Nothing check. An empty array is allowed and makes the getter
    ''' return "".
    ''' </summary>
    Public Shared _ListofFileName() As String
End Class
''' <summary>
''' Extension's fallback lives in this class, apart from every other property's array, so filling
''' one list does not fill the others.
''' </summary>
Public Class Properties_Extension
    ''' <summary>
    ''' Properties_Task.Extension reads this only while that instance's _extension is Nothing, and
    ''' it must be assigned before such a read, as with _ListofFileName.
    ''' </summary>
    Public Shared _ListofExtension() As String
End Class

Public Class Properties_CreationTime
    ''' <summary>
    ''' The getters in this file read only element 0, so entries after the first never change what
    ''' CreationTime returns.
    ''' </summary>
    Public Shared _ListofCreationTime() As String
End Class

Public Class Properties_CreationTimeUtc
    ''' <summary>
    ''' This is kept apart from _ListofCreationTime, so the UTC fallback can name a different
    ''' variable from the local one.
    ''' </summary>
    Public Shared _ListofCreationTimeUtc() As String
End Class

Public Class Properties_LastAccessTimeUtc
    ''' <summary>
    ''' The getter reads element 0 on every call, so changing that element in place, without
    ''' replacing the array, also changes what each unset LastAccessTimeUtc returns.
    ''' </summary>
    Public Shared _ListofLastAccessTimeUtc() As String
End Class

Public Class Properties_LastAccessTime
    ''' <summary>
    ''' If element 0 is itself Nothing, LastAccessTime returns Nothing rather than "", because the
    ''' getter copies the entry without checking it.
    ''' </summary>
    Public Shared _ListofLastAccessTime() As String
End Class

Public Class Properties_LastWriteTime
    ''' <summary>
    ''' Example: with this list set to {"User::W"}, an instance whose _lastWriteTime was set to ""
    ''' still returns "", because "" counts as chosen.
    ''' </summary>
    Public Shared _ListofLastWriteTime() As String
End Class

Public Class Properties_LastWriteTimeUtc
    ''' <summary>
    ''' An empty array here makes LastWriteTimeUtc return "" on every instance that has not set the
    ''' property.
    ''' </summary>
    Public Shared _ListofLastWriteTimeUtc() As String
End Class

Public Class Properties_FileInUse
    ''' <summary>
    ''' FileInUse falls back to this list, which holds variable names like the others, not True or
    ''' False values.
    ''' </summary>
    Public Shared _ListofFileInUse() As String
End Class

Public Class Properties_Hidden
    ''' <summary>
    ''' Hidden has the same assign-before-read requirement as FileName.
    ''' </summary>
    Public Shared _ListofHidden() As String
End Class

Public Class Properties_Readonly
    ''' <summary>
    ''' This backs the bracketed [Readonly] property, but the class name needs no brackets because
    ''' Properties_Readonly is not a keyword.
    ''' </summary>
    Public Shared _ListofReadonly() As String
End Class

Public Class Properties_Compressed
    ''' <summary>
    ''' Compressed falls back to element 0 of this array when its field is Nothing.
    ''' </summary>
    Public Shared _ListofCompressed() As String
End Class

Public Class Properties_Archived
    ''' <summary>
    ''' Archived falls back to element 0 of this array when its field is Nothing.
    ''' </summary>
    Public Shared _ListofArchived() As String
End Class

Public Class Properties_Encrypted
    ''' <summary>
    ''' Encrypted falls back to element 0 of this array when its field is Nothing.
    ''' </summary>
    Public Shared _ListofEncrypted() As String
End Class

Public Class Properties_FileContent
    ''' <summary>
    ''' The entries are variable names, so the size limit in FileContent's help text has no bearing
    ''' on what this list holds.
    ''' </summary>
    Public Shared _ListofFileContent() As String
End Class

Public Class Properties_FileSize
    ''' <summary>
    ''' FileSize falls back to this list. Its entries are strings like every other list's, not
    ''' numbers.
    ''' </summary>
    Public Shared _ListofFileSize() As String
End Class

Public Class Properties_FileExists
    ''' <summary>
    ''' FileExists falls back to this list when its field has not been set.
    ''' </summary>
    Public Shared _ListofFileExists() As String
End Class

''' <summary>
''' Object shown in the property grid. Each String property holds the name of the package variable
''' that should receive one file property, not the property value itself. Every getter follows the
''' same rule as FileName.
''' </summary>
Public Class Properties_Task

#Region "General Settings Properties"

    ''' <summary>
    ''' Nothing means no variable has been chosen yet. Any other value, including "", is kept as
    ''' chosen and hides the shared list.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Category groups the entry in the grid, Description is its help text, and the TypeConverter
    ''' type decides how the grid edits the value.
    ''' </summary>
    <CategoryAttribute("General Settings"), DescriptionAttribute("Name of the file.")> _
    <TypeConverter(GetType(LoadTaskVariableFileName))> _
    <Browsable(True)> _
    Public Property FileName() As String
        Get
            ' Stays "" when the field is unset and the shared list is empty.
            Dim retVal As String = ""
            ' The explicit value comes first, then the first list entry. Example: with the field
            ' Nothing and the list {"User::A", "User::B"}, the getter gives "User::A". With the
            ' field "User::C", it gives "User::C" whatever the list holds.
            If _fileName IsNot Nothing Then
                ' The field is returned as it is, so a field of "" gives "" even when the shared
                ' list has entries.
                retVal = _fileName
            ElseIf Properties_FileName._ListofFileName.Length > 0 Then
                ' The entry is read on every call and never stored back into _fileName, so a later
                ' change to the shared array shows in the next read.
                retVal = Properties_FileName._ListofFileName(0)
            End If
            ' This is Nothing only when the field is unset and the list's first entry is Nothing.
            Return retVal
        End Get
        Set(ByVal value As String)
            ' Setting Nothing restores the fallback to the first list entry; setting "" does not.
            _fileName = value
        End Set
    End Property

    ''' <summary>
    ''' This stays Nothing until the setter assigns it, and the getter then falls back to
    ''' _ListofFileExists.
    ''' </summary>
    Private _fileexists As String
    ''' <summary>
    ''' It is grouped under General Settings with FileName, FileSize and Extension.
    ''' </summary>
    <CategoryAttribute("General Settings"), DescriptionAttribute("Indicates wheather file exists at the specified location.")> _
    <TypeConverter(GetType(LoadTaskVariableFileExists))> _
    <Browsable(True)> _
    Public Property FileExists() As String
        Get
            ' Example: with the field Nothing and the list empty, neither branch runs and this ""
            ' is returned.
            Dim retVal As String = ""
            If _fileexists IsNot Nothing Then
                retVal = _fileexists
            ElseIf Properties_FileExists._ListofFileExists.Length > 0 Then
                ' Example: with the field Nothing and the list {"User::Exists"}, the getter gives
                ' "User::Exists".
                retVal = Properties_FileExists._ListofFileExists(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            ' Passing Nothing here undoes an earlier choice and sends later reads back to the
            ' shared list.
            _fileexists = value
        End Set
    End Property

    ''' <summary>
    ''' This holds the name of a variable, not a byte count, even though the help text speaks of
    ''' bytes.
    ''' </summary>
    Private _filesize As String
    <CategoryAttribute("General Settings"), DescriptionAttribute("File size in bytes.")> _
    <TypeConverter(GetType(LoadTaskVariableFileSize))> _
    <Browsable(True)> _
    Public Property FileSize() As String
        Get
            Dim retVal As String = ""
            ' A chosen name wins over the list, so instances that share the list can still map
            ' FileSize to different variables.
            If _filesize IsNot Nothing Then
                retVal = _filesize
            ElseIf Properties_FileSize._ListofFileSize.Length > 0 Then
                ' If _ListofFileSize is Nothing, reaching this branch throws
                ' NullReferenceException from the Length check.
                retVal = Properties_FileSize._ListofFileSize(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _filesize = value
        End Set
    End Property


    ''' <summary>
    ''' This is set only through Extension's setter, which stores any value, "" included, without
    ''' checking it.
    ''' </summary>
    Private _extension As String
    <CategoryAttribute("General Settings"), DescriptionAttribute("File extension of the file.")> _
    <TypeConverter(GetType(LoadTaskVariableExtension))> _
    <Browsable(True)> _
    Public Property Extension() As String
        Get
            Dim retVal As String = ""
            If _extension IsNot Nothing Then
                retVal = _extension
            ElseIf Properties_Extension._ListofExtension.Length > 0 Then
                ' Example: with the field Nothing and the list {"User::Ext", "User::Other"}, the
                ' getter gives "User::Ext".
                retVal = Properties_Extension._ListofExtension(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _extension = value
        End Set
    End Property
#End Region

#Region "Date Settings Properties"

    ''' <summary>
    ''' Local and UTC times are separate properties, so each can be mapped to its own variable or
    ''' left unset independently.
    ''' </summary>
    Private _creationTime As String
    ''' <summary>
    ''' The Date Settings category groups the six time properties in the grid, apart from the
    ''' general ones.
    ''' </summary>
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was created.")> _
    <TypeConverter(GetType(LoadTaskVariableCreationTime))> _
    <Browsable(True)> _
    Public Property CreationTime() As String
        Get
            Dim retVal As String = ""
            If _creationTime IsNot Nothing Then
                ' Once set to any value other than Nothing, this is returned no matter what
                ' _ListofCreationTime holds.
                retVal = _creationTime
            ElseIf Properties_CreationTime._ListofCreationTime.Length > 0 Then
                retVal = Properties_CreationTime._ListofCreationTime(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _creationTime = value
        End Set
    End Property

    ''' <summary>
    ''' The UTC variant has its own field, so setting CreationTime leaves CreationTimeUtc on its
    ''' fallback.
    ''' </summary>
    Private _creationTimeUtc As String
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was creaed in coordinated universal time (UTC).")> _
    <TypeConverter(GetType(LoadTaskVariableCreationTimeUtc))> _
    <Browsable(True)> _
    Public Property CreationTimeUtc() As String
        Get
            Dim retVal As String = ""
            If _creationTimeUtc IsNot Nothing Then
                retVal = _creationTimeUtc
            ElseIf Properties_CreationTimeUtc._ListofCreationTimeUtc.Length > 0 Then
                ' This reads the UTC list, not _ListofCreationTime, so the two times fall back to
                ' the entries of different arrays.
                retVal = Properties_CreationTimeUtc._ListofCreationTimeUtc(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _creationTimeUtc = value
        End Set
    End Property

    ''' <summary>
    ''' Each of the four access and write time properties keeps its own field and list, in the same
    ''' pattern as the creation times.
    ''' </summary>
    Private _lastAccessTimeUtc As String
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was last accessed in coordinated universal time (UTC).")> _
    <TypeConverter(GetType(LoadTaskVariableLastAccessTimeUtc))> _
    <Browsable(True)> _
    Public Property LastAccessTimeUtc() As String
        Get
            Dim retVal As String = ""
            If _lastAccessTimeUtc IsNot Nothing Then
                retVal = _lastAccessTimeUtc
            ElseIf Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc.Length > 0 Then
                ' When this list is empty the getter skips this line and returns "".
                retVal = Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _lastAccessTimeUtc = value
        End Set
    End Property

    Private _lastAccessTime As String
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was last accessed.")> _
    <TypeConverter(GetType(LoadTaskVariableLastAccessTime))> _
    <Browsable(True)> _
     Public Property LastAccessTime() As String
        Get
            Dim retVal As String = ""
            If _lastAccessTime IsNot Nothing Then
                retVal = _lastAccessTime
            ElseIf Properties_LastAccessTime._ListofLastAccessTime.Length > 0 Then
                ' Only the first entry is used, so the order of the names in _ListofLastAccessTime
                ' decides the fallback.
                retVal = Properties_LastAccessTime._ListofLastAccessTime(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            ' Setting "" here, unlike Nothing, blocks the fallback for this instance.
            _lastAccessTime = value
        End Set
    End Property

    Private _lastWriteTime As String
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was last written to.")> _
    <TypeConverter(GetType(LoadTaskVariableLastWriteTime))> _
    <Browsable(True)> _
      Public Property LastWriteTime() As String
        Get
            Dim retVal As String = ""
            If _lastWriteTime IsNot Nothing Then
                retVal = _lastWriteTime
            ElseIf Properties_LastWriteTime._ListofLastWriteTime.Length > 0 Then
                ' The fallback is not copied into _lastWriteTime, so the instance still counts as
                ' unset after this read.
                retVal = Properties_LastWriteTime._ListofLastWriteTime(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _lastWriteTime = value
        End Set
    End Property

    Private _lastWriteTimeUtc As String
    <CategoryAttribute("Date Settings"), DescriptionAttribute("When the file was last written to in coordinated universal time (UTC).")> _
    <TypeConverter(GetType(LoadTaskVariableLastWriteTimeUtc))> _
    <Browsable(True)> _
      Public Property LastWriteTimeUtc() As String
        Get
            Dim retVal As String = ""
            If _lastWriteTimeUtc IsNot Nothing Then
                retVal = _lastWriteTimeUtc
            ElseIf Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc.Length > 0 Then
                ' The same precondition applies here: _ListofLastWriteTimeUtc must be assigned
                ' before an unset instance is read.
                retVal = Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _lastWriteTimeUtc = value
        End Set
    End Property
#End Region

#Region "Operational Data Properties"


    Private _fileInUse As String
    ''' <summary>
    ''' The Operational Data category groups the in-use, attribute and content properties in the
    ''' grid.
    ''' </summary>
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is in use (perhaps being uploaded from the mainframe).")> _
    <TypeConverter(GetType(LoadTaskVariableFileInUse))> _
    <Browsable(True)> _
         Public Property FileInUse() As String
        Get
            Dim retVal As String = ""
            If _fileInUse IsNot Nothing Then
                retVal = _fileInUse
            ElseIf Properties_FileInUse._ListofFileInUse.Length > 0 Then
                ' With the field Nothing and the list {"User::InUse"}, the getter gives
                ' "User::InUse".
                retVal = Properties_FileInUse._ListofFileInUse(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _fileInUse = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other attribute properties, this is a String holding a variable name, so the grid
    ''' shows text, not a check box value.
    ''' </summary>
    Private _hidden As String
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is set to hidden.")> _
    <TypeConverter(GetType(LoadTaskVariableHidden))> _
    <Browsable(True)> _
        Public Property Hidden() As String
        Get
            Dim retVal As String = ""
            If _hidden IsNot Nothing Then
                retVal = _hidden
            ElseIf Properties_Hidden._ListofHidden.Length > 0 Then
                retVal = Properties_Hidden._ListofHidden(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _hidden = value
        End Set
    End Property

    ''' <summary>
    ''' This field keeps the lowercase name, while the property it backs needs brackets.
    ''' </summary>
    Private _readonly As String
    ''' <summary>
    ''' The property below is written [Readonly] because ReadOnly is a Visual Basic keyword and
    ''' names are not case sensitive, so the brackets must stay.
    ''' </summary>
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is read only.")> _
    <TypeConverter(GetType(LoadTaskVariableReadonly))> _
    <Browsable(True)> _
        Public Property [Readonly]() As String
        Get
            Dim retVal As String = ""
            If _readonly IsNot Nothing Then
                retVal = _readonly
            ElseIf Properties_Readonly._ListofReadonly.Length > 0 Then
                ' Reading [Readonly] in code also needs the brackets, for example obj.[Readonly].
                retVal = Properties_Readonly._ListofReadonly(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _readonly = value
        End Set
    End Property

    Private _compressed As String
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is using NTFS compression.")> _
    <TypeConverter(GetType(LoadTaskVariableCompressed))> _
    <Browsable(True)> _
        Public Property Compressed() As String
        Get
            Dim retVal As String = ""
            ' Compressed, Archived and Encrypted repeat the same Nothing-first, then list, then ""
            ' order.
            If _compressed IsNot Nothing Then
                retVal = _compressed
            ElseIf Properties_Compressed._ListofCompressed.Length > 0 Then
                retVal = Properties_Compressed._ListofCompressed(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _compressed = value
        End Set
    End Property

    Private _archived As String
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is archived (zipped).")> _
    <TypeConverter(GetType(LoadTaskVariableArchived))> _
    <Browsable(True)> _
        Public Property Archived() As String
        Get
            Dim retVal As String = ""
            If _archived IsNot Nothing Then
                retVal = _archived
            ElseIf Properties_Archived._ListofArchived.Length > 0 Then
                ' The entry is copied as it is, so a Nothing entry makes Archived return Nothing.
                retVal = Properties_Archived._ListofArchived(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _archived = value
        End Set
    End Property

    Private _encrypted As String
    <CategoryAttribute("Operational Data"), DescriptionAttribute("Set to true if the file is encrypted.")> _
    <TypeConverter(GetType(LoadTaskVariableEncrypted))> _
    <Browsable(True)> _
        Public Property Encrypted() As String
        Get
            Dim retVal As String = ""
            If _encrypted IsNot Nothing Then
                retVal = _encrypted
            ElseIf Properties_Encrypted._ListofEncrypted.Length > 0 Then
                ' When _encrypted is unset and this list is empty, the getter returns "".
                retVal = Properties_Encrypted._ListofEncrypted(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            _encrypted = value
        End Set
    End Property

    ''' <summary>
    ''' This holds the name of the variable for the file text, not the text itself.
    ''' </summary>
    Private _filecontent As String
    ''' <summary>
    ''' The size limit here is help text only; nothing in this class checks the file size.
    ''' </summary>
    <CategoryAttribute("Operational Data"), DescriptionAttribute("File text content. 50 MB FILE SIZE LIMIT!")> _
    <TypeConverter(GetType(LoadTaskVariableFileContent))> _
    <Browsable(True)> _
    Public Property FileContent() As String
        Get
            Dim retVal As String = ""
            If _filecontent IsNot Nothing Then
                retVal = _filecontent
            ElseIf Properties_FileContent._ListofFileContent.Length > 0 Then
                ' With the field Nothing and the list {"User::Body"}, the getter gives
                ' "User::Body".
                retVal = Properties_FileContent._ListofFileContent(0)
            End If
            Return retVal
        End Get
        Set(ByVal value As String)
            ' No length or content check runs here, so any string, a long one included, is stored
            ' as it is.
            _filecontent = value
        End Set
    End Property

#End Region

End Class

End Namespace
