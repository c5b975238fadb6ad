' Holds one shared string array per file attribute and a Properties_Task class whose seventeen
' string properties are shown in a property grid through System.ComponentModel attributes. Each
' getter returns the value set on that instance or, when none was set, the first entry of the
' matching shared array, or "" when that array is empty. Because the arrays are Shared, every
' Properties_Task object with no value of its own shows the same default. Each array has to be
' assigned before any getter falls back to it, since the getters read its Length without checking
' for Nothing.
Imports ZENMEFEN.TaskFactory.FilePropertiesTask

Namespace FilePropertiesTask

    ''' <summary>
    ''' Each of these holder classes has only a Shared field and is never instantiated here; the
    ''' array lives once per AppDomain, not per Properties_Task, so writing to it changes the
    ''' fallback for every task object at once.
    ''' </summary>
    Public Class Properties_FileName
        ''' <summary>
        ''' Starts as Nothing; assign at least a zero-length array before FileName is read while
        ''' _FileName is unset, because the getter calls Length on it directly and would throw
        ''' NullReferenceException.
        ''' </summary>
        Public Shared _ListofFileName() As String
    End Class
    Public Class Properties_Extension
        ''' <summary>
        ''' A zero-length array here makes Extension return "" rather than fail.
        ''' </summary>
        Public Shared _ListofExtension() As String
    End Class
    Public Class Properties_CreationTime
        ''' <summary>
        ''' Only element 0 is ever read by CreationTime; later entries are not consulted by any
        ''' getter in this class.
        ''' </summary>
        Public Shared _ListofCreationTime() As String
    End Class
    Public Class Properties_CreationTimeUtc
        ''' <summary>
        ''' Kept apart from the local-time array, so the two creation-time defaults can disagree.
        ''' </summary>
        Public Shared _ListofCreationTimeUtc() As String
    End Class
    Public Class Properties_LastAccessTimeUtc
        Public Shared _ListofLastAccessTimeUtc() As String
    End Class
    Public Class Properties_LastAccessTime
        Public Shared _ListofLastAccessTime() As String
    End Class
    Public Class Properties_LastWriteTime
        Public Shared _ListofLastWriteTime() As String
    End Class
    Public Class Properties_LastWriteTimeUtc
        Public Shared _ListofLastWriteTimeUtc() As String
    End Class
    Public Class Properties_FileInUse
        ''' <summary>
        ''' Read by FileInUse as text; nothing here restricts it to "True" or "False".
        ''' </summary>
        Public Shared _ListofFileInUse() As String
    End Class
    Public Class Properties_Hidden
        Public Shared _ListofHidden() As String
    End Class
    Public Class Properties_Readonly
        Public Shared _ListofReadonly() As String
    End Class
    Public Class Properties_Compressed
        Public Shared _ListofCompressed() As String
    End Class
    Public Class Properties_Archived
        Public Shared _ListofArchived() As String
    End Class
    Public Class Properties_Encrypted
        Public Shared _ListofEncrypted() As String
    End Class
    Public Class Properties_FileContent
        ''' <summary>
        ''' The same fallback array serves FileContent for all task objects, so a large string
        ''' placed here is shared, not duplicated per instance by this class.
        ''' </summary>
        Public Shared _ListofFileContent() As String
    End Class
    Public Class Properties_FileSize
        Public Shared _ListofFileSize() As String
    End Class
    Public Class Properties_FileExists
        ''' <summary>
        ''' Fallback source for FileExists, read at index 0 like every other array.
        ''' </summary>
        Public Shared _ListofFileExists() As String
    End Class
    ''' <summary>
    ''' Every property follows the same order: the instance's own backing field first, then element
    ''' 0 of its shared array, then "". Properties are grouped by Category into General Settings
    ''' (four), Date Settings (six) and Operational Data (seven).
    ''' </summary>
    Public Class Properties_Task


        ''' <summary>
        ''' Backing fields stay Nothing until a setter runs; Nothing means "use the shared default",
        ''' while any string, including "", means "use this value".
        ''' </summary>
        Dim _FileName As String
        Dim _Extension As String
        Dim _CreationTime As String
        Dim _CreationTimeUtc As String
        Dim _LastAccessTime As String
        Dim _LastAccessTimeUtc As String
        Dim _LastWriteTime As String
        Dim _LastWriteTimeUtc As String

        ''' <summary>
        ''' Attribute flags are stored as strings, not Boolean, and no getter or setter parses them,
        ''' so whatever text is assigned is returned unchanged.
        ''' </summary>
        Dim _FileInUse As String
        Dim _Hidden As String
        Dim _Readonly As String
        Dim _Compressed As String
        Dim _Archived As String
        Dim _Encrypted As String

        ''' <summary>
        ''' Size and existence are also plain strings; nothing here checks that FileSize is numeric.
        ''' </summary>
        Dim _FileContent As String
        Dim _FileSize As String
        Dim _FileExists As String


        ''' <summary>
        ''' Description and Category supply the grid's help text and grouping, Browsable(True) keeps
        ''' the property visible, and TypeConverter attaches FileNameConverter to the grid entry.
        ''' </summary>
        <System.ComponentModel.Description("Name of the file.")> _
        <System.ComponentModel.Category("General Settings")>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(FileNameConverter))> _
        Public Property FileName As String
            Get
                ' Starting from "" makes the result an empty string, not Nothing, when the field
                ' is unset and the shared array is empty.
                Dim sResults As String = ""
                ' IsNothing is tested rather than emptiness, so an explicitly set "" overrides the
                ' shared default. For example, with _ListofFileName = {"a.txt", "b.txt"} and
                ' _FileName unset, FileName returns "a.txt"; after FileName = "" it returns "".
                If Not IsNothing(_FileName) Then
                    sResults = _FileName
                Else
                    ' Guards only against a zero-length array; a Nothing array is not guarded and
                    ' throws here.
                    If Properties_FileName._ListofFileName.Length > 0 Then
                        ' Only the first entry is taken; with {"a.txt", "b.txt"} the value "b.txt"
                        ' is never returned by this getter.
                        sResults = Properties_FileName._ListofFileName(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                ' Assigning Nothing clears the instance value, so the next read falls back to the
                ' shared array again.
                _FileName = value
            End Set
        End Property

        ''' <summary>
        ''' FileExists sits in General Settings beside FileName and follows the same three-step
        ''' lookup.
        ''' </summary>
        <System.ComponentModel.TypeConverter(GetType(FileExistsConverter))> _
        <System.ComponentModel.Description("Indicates wheather file exists at the specified location.")> _
        <System.ComponentModel.Category("General Settings")>
        <System.ComponentModel.Browsable(True)> _
        Public Property FileExists As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_FileExists) Then
                    sResults = _FileExists
                Else
                    ' Same precondition as FileName: Properties_FileExists._ListofFileExists must
                    ' already be assigned when _FileExists is Nothing.
                    If Properties_FileExists._ListofFileExists.Length > 0 Then
                        sResults = Properties_FileExists._ListofFileExists(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _FileExists = value
            End Set
        End Property

        ''' <summary>
        ''' FileSize is text, so a value such as "1024" is returned exactly as stored, with no unit
        ''' or number conversion.
        ''' </summary>
        <System.ComponentModel.Category("General Settings")> _
        <System.ComponentModel.TypeConverter(GetType(FileSizeConverter))> _
        <System.ComponentModel.Description("File size in bytes.")> _
        <System.ComponentModel.Browsable(True)> _
        Public Property FileSize As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_FileSize) Then
                    sResults = _FileSize
                Else
                    If Properties_FileSize._ListofFileSize.Length > 0 Then
                        sResults = Properties_FileSize._ListofFileSize(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                ' Any string is accepted, including non-numeric text.
                _FileSize = value
            End Set
        End Property

        ''' <summary>
        ''' Extension is the fourth and last General Settings entry.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(ExtensionConverter))> _
        <System.ComponentModel.Description("File extension of the file.")> _
        <System.ComponentModel.Category("General Settings")>
        Public Property Extension As String
            Get
                Dim sResults As String = ""
                ' An extension explicitly set to "" (a file with no extension) is kept, not
                ' replaced by the shared default.
                If Not IsNothing(_Extension) Then
                    sResults = _Extension
                Else
                    If Properties_Extension._ListofExtension.Length > 0 Then
                        sResults = Properties_Extension._ListofExtension(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Extension = value
            End Set
        End Property

        ''' <summary>
        ''' The six Date Settings properties come in local/UTC pairs, each pair member with its own
        ''' field and own array; setting CreationTime does not update CreationTimeUtc, nor the
        ''' reverse.
        ''' </summary>
        <System.ComponentModel.Description("When the file was created.")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Category("Date Settings")>
        <System.ComponentModel.TypeConverter(GetType(CreationTimeConverter))> _
        Public Property CreationTime As String
            Get
                ' The time is handled as a string, so no date format or time zone conversion
                ' happens on read.
                Dim sResults As String = ""
                If Not IsNothing(_CreationTime) Then
                    sResults = _CreationTime
                Else
                    If Properties_CreationTime._ListofCreationTime.Length > 0 Then
                        sResults = Properties_CreationTime._ListofCreationTime(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _CreationTime = value
            End Set
        End Property

        ''' <summary>
        ''' Independent of CreationTime; both must be set if both should agree.
        ''' </summary>
        <System.ComponentModel.TypeConverter(GetType(CreationTimeUtcConverter))> _
        <System.ComponentModel.Description("When the file was creaed in coordinated universal time (UTC).")>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Category("Date Settings")> _
        Public Property CreationTimeUtc As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_CreationTimeUtc) Then
                    sResults = _CreationTimeUtc
                Else
                    ' Reads Properties_CreationTimeUtc, not the local-time array, for its default.
                    If Properties_CreationTimeUtc._ListofCreationTimeUtc.Length > 0 Then
                        sResults = Properties_CreationTimeUtc._ListofCreationTimeUtc(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _CreationTimeUtc = value
            End Set
        End Property

        ''' <summary>
        ''' LastAccessTime pairs with LastAccessTimeUtc below, again with no link between them.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Description("When the file was last accessed.")>
        <System.ComponentModel.TypeConverter(GetType(LastAccessTimeConverter))> _
        <System.ComponentModel.Category("Date Settings")> _
        Public Property LastAccessTime As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_LastAccessTime) Then
                    sResults = _LastAccessTime
                Else
                    ' Throws if Properties_LastAccessTime._ListofLastAccessTime is still Nothing
                    ' when no instance value is set.
                    If Properties_LastAccessTime._ListofLastAccessTime.Length > 0 Then
                        sResults = Properties_LastAccessTime._ListofLastAccessTime(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _LastAccessTime = value
            End Set
        End Property

        ''' <summary>
        ''' UTC counterpart of LastAccessTime with its own backing field and fallback array.
        ''' </summary>
        <System.ComponentModel.Category("Date Settings")>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(LastAccessTimeUtcConverter))> _
        <System.ComponentModel.Description("When the file was last accessed in coordinated universal time (UTC).")> _
        Public Property LastAccessTimeUtc As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_LastAccessTimeUtc) Then
                    sResults = _LastAccessTimeUtc
                Else
                    If Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc.Length > 0 Then
                        sResults = Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _LastAccessTimeUtc = value
            End Set
        End Property


        ''' <summary>
        ''' LastWriteTime follows the same fallback order as the other date properties.
        ''' </summary>
        <System.ComponentModel.TypeConverter(GetType(LastWriteTimeConverter))> _
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.Category("Date Settings")> _
        <System.ComponentModel.Description("When the file was last written to.")> _
        Public Property LastWriteTime As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_LastWriteTime) Then
                    sResults = _LastWriteTime
                Else
                    If Properties_LastWriteTime._ListofLastWriteTime.Length > 0 Then
                        sResults = Properties_LastWriteTime._ListofLastWriteTime(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _LastWriteTime = value
            End Set
        End Property

        ''' <summary>
        ''' Last member of the Date Settings group.
        ''' </summary>
        <System.ComponentModel.Category("Date Settings")> _
        <System.ComponentModel.TypeConverter(GetType(LastWriteTimeUtcConverter))> _
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Description("When the file was last written to in coordinated universal time (UTC).")>
        Public Property LastWriteTimeUtc As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_LastWriteTimeUtc) Then
                    sResults = _LastWriteTimeUtc
                Else
                    If Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc.Length > 0 Then
                        ' Element 0 of the UTC write-time array is the only fallback.
                        sResults = Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _LastWriteTimeUtc = value
            End Set
        End Property

        ''' <summary>
        ''' First of the Operational Data group; the value is whatever string was set or defaulted,
        ''' not a live check of the file.
        ''' </summary>
        <System.ComponentModel.Description("Set to true if the file is in use (perhaps being uploaded from the mainframe).")> _
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Category("Operational Data")> _
        <System.ComponentModel.TypeConverter(GetType(FileInUseConverter))> _
        Public Property FileInUse As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_FileInUse) Then
                    sResults = _FileInUse
                Else
                    If Properties_FileInUse._ListofFileInUse.Length > 0 Then
                        sResults = Properties_FileInUse._ListofFileInUse(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _FileInUse = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden returns stored text only; it does not inspect the file's attributes when read.
        ''' </summary>
        <System.ComponentModel.TypeConverter(GetType(HiddenConverter))> _
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.Description("Set to true if the file is set to hidden.")> _
        <System.ComponentModel.Category("Operational Data")> _
        Public Property Hidden As String
            Get
                Dim sResults As String = ""
                ' A set value such as "False" wins over a shared default of "True", because only
                ' Nothing triggers the fallback.
                If Not IsNothing(_Hidden) Then
                    sResults = _Hidden
                Else
                    If Properties_Hidden._ListofHidden.Length > 0 Then
                        sResults = Properties_Hidden._ListofHidden(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Hidden = value
            End Set
        End Property

        ''' <summary>
        ''' Readonly is bracketed because ReadOnly is a Visual Basic keyword; the property is still
        ''' reached as Readonly from calling code.
        ''' </summary>
        <System.ComponentModel.Description("Set to true if the file is read only.")> _
        <System.ComponentModel.Category("Operational Data")>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(ReadonlyConverter))> _
        Public Property [Readonly] As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_Readonly) Then
                    sResults = _Readonly
                Else
                    If Properties_Readonly._ListofReadonly.Length > 0 Then
                        sResults = Properties_Readonly._ListofReadonly(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Readonly = value
            End Set
        End Property

        ''' <summary>
        ''' Compressed is a string flag and is not checked against the file system here.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(CompressedConverter))> _
        <System.ComponentModel.Description("Set to true if the file is using NTFS compression.")> _
        <System.ComponentModel.Category("Operational Data")> _
        Public Property Compressed As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_Compressed) Then
                    sResults = _Compressed
                Else
                    If Properties_Compressed._ListofCompressed.Length > 0 Then
                        sResults = Properties_Compressed._ListofCompressed(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Compressed = value
            End Set
        End Property

        ''' <summary>
        ''' Archived uses its own field and array like the other flags; setting it does not affect
        ''' any sibling flag.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(ArchivedConverter))> _
        <System.ComponentModel.Description("Set to true if the file is archived (zipped).")> _
        <System.ComponentModel.Category("Operational Data")> _
        Public Property Archived As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_Archived) Then
                    sResults = _Archived
                Else
                    If Properties_Archived._ListofArchived.Length > 0 Then
                        sResults = Properties_Archived._ListofArchived(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Archived = value
            End Set
        End Property

        ''' <summary>
        ''' Encrypted is the last string flag before FileContent.
        ''' </summary>
        <System.ComponentModel.Description("Set to true if the file is encrypted.")> _
        <System.ComponentModel.TypeConverter(GetType(EncryptedConverter))> _
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.Category("Operational Data")> _
        Public Property Encrypted As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_Encrypted) Then
                    sResults = _Encrypted
                Else
                    If Properties_Encrypted._ListofEncrypted.Length > 0 Then
                        sResults = Properties_Encrypted._ListofEncrypted(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                _Encrypted = value
            End Set
        End Property

        ''' <summary>
        ''' Neither accessor enforces the size limit named in the description; any string assigned
        ''' is stored and returned whole.
        ''' </summary>
        <System.ComponentModel.Description("File text content. 50 MB FILE SIZE LIMIT!")> _
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverter(GetType(FileContentConverter))> _
        <System.ComponentModel.Category("Operational Data")> _
        Public Property FileContent As String
            Get
                Dim sResults As String = ""
                If Not IsNothing(_FileContent) Then
                    sResults = _FileContent
                Else
                    ' When no content was set on this instance, the first shared content string is
                    ' returned for every such instance.
                    If Properties_FileContent._ListofFileContent.Length > 0 Then
                        sResults = Properties_FileContent._ListofFileContent(0)
                    End If
                End If
                Return sResults
            End Get
            Set(value As String)
                ' Setting content here affects only this instance; the shared array is left
                ' unchanged.
                _FileContent = value
            End Set
        End Property

    End Class

End Namespace
