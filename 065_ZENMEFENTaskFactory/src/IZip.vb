''' <summary>
''' Zip settings: self-extracting output, compression level, subdirectory inclusion and a temporary
''' working directory.
''' </summary>
Public Interface IZip
    Property CreateSelfExtractingExe As Boolean
    Property ZipCompressionLevel As Enums.CompressionLevelEnum
    Property IncludeSubdirectories As Boolean
    Property TemporaryDirectory As String
End Interface
