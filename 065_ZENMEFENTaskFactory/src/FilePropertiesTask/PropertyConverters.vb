Imports System.ComponentModel

Namespace FilePropertiesTask

    ''' <summary>
    ''' Offers the names held in one Properties_* list (the package variables the value can go to)
    ''' as the drop-down choices of a FilePropertiesTaskUIView property. Any other text can still be
    ''' typed in.
    ''' </summary>
    Public MustInherit Class VariableListConverter
        Inherits StringConverter

        Protected MustOverride ReadOnly Property List As String()

        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
            Return False
        End Function

        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(If(List, New String() {}))
        End Function
    End Class

    Public Class FileNameConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_FileName._ListofFileName
            End Get
        End Property
    End Class

    Public Class FileExistsConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_FileExists._ListofFileExists
            End Get
        End Property
    End Class

    Public Class FileSizeConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_FileSize._ListofFileSize
            End Get
        End Property
    End Class

    Public Class ExtensionConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Extension._ListofExtension
            End Get
        End Property
    End Class

    Public Class CreationTimeConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_CreationTime._ListofCreationTime
            End Get
        End Property
    End Class

    Public Class CreationTimeUtcConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_CreationTimeUtc._ListofCreationTimeUtc
            End Get
        End Property
    End Class

    Public Class LastAccessTimeConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_LastAccessTime._ListofLastAccessTime
            End Get
        End Property
    End Class

    Public Class LastAccessTimeUtcConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_LastAccessTimeUtc._ListofLastAccessTimeUtc
            End Get
        End Property
    End Class

    Public Class LastWriteTimeConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_LastWriteTime._ListofLastWriteTime
            End Get
        End Property
    End Class

    Public Class LastWriteTimeUtcConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_LastWriteTimeUtc._ListofLastWriteTimeUtc
            End Get
        End Property
    End Class

    Public Class FileInUseConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_FileInUse._ListofFileInUse
            End Get
        End Property
    End Class

    Public Class HiddenConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Hidden._ListofHidden
            End Get
        End Property
    End Class

    Public Class ReadonlyConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Readonly._ListofReadonly
            End Get
        End Property
    End Class

    Public Class CompressedConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Compressed._ListofCompressed
            End Get
        End Property
    End Class

    Public Class ArchivedConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Archived._ListofArchived
            End Get
        End Property
    End Class

    Public Class EncryptedConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_Encrypted._ListofEncrypted
            End Get
        End Property
    End Class

    Public Class FileContentConverter : Inherits VariableListConverter
        Protected Overrides ReadOnly Property List As String()
            Get
                Return Properties_FileContent._ListofFileContent
            End Get
        End Property
    End Class

End Namespace
