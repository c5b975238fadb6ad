' Collects the enumerations the task library uses as setting values, one nested enum per feature
' area such as database, email, file transfer, compression, data cleansing, upsert and address
' parsing. Many members carry System.ComponentModel Description attributes with display text, and
' the data-cleansing actions also carry GroupName attributes from GroupNameAttribute, so code that
' reads those attributes can label and group members. Enum values convert to and from their
' underlying integers, so a setting kept as a number keeps its meaning only while each member
' keeps its number. Where no values are written, numbering follows declaration order, and
' inserting a member shifts every member after it.
Imports System.ComponentModel

''' <summary>
''' Enums has no members of its own and serves only as a container, so each enum is referred to as
''' Enums.Name.
''' </summary>
Public Class Enums

#Region "Database"
    ''' <summary>
    ''' Explicit values 0 to 3, so a field of this type left at its default holds DirectSQL.
    ''' </summary>
    Public Enum SQLExecuteMode
        DirectSQL = 0
        Variable = 1
        ColumnDirectSQL = 2
        ColumnFilePath = 3
    End Enum

    ''' <summary>
    ''' No explicit values: Use_First_Value is 0, Use_Last_Value 1 and Report_Error 2. A new member
    ''' belongs at the end so that these numbers stay as they are.
    ''' </summary>
    Public Enum LookupCacheMultipleMatchPolicy
        Use_First_Value
        Use_Last_Value
        Report_Error
    End Enum
#End Region

#Region "Data Types"
    ''' <summary>
    ''' No member has the value 0, so a field of this type left at its default holds an unnamed
    ''' value, and Enum.IsDefined returns False for it. Members are not declared in value order, so
    ''' code must not rely on their order.
    ''' </summary>
    Public Enum DataTypeEnum
        DT_BOOL = 11
        DT_BYTES = 128
        DT_CY = 6
        DT_DATE = 7
        DT_DBDATE = 133
        DT_DBTIME = 134
        DT_DBTIMESTAMP = 135
        DT_DBTIME2 = 145
        DT_DBTIMESTAMP2 = 304
        DT_DBTIMESTAMPOFFSET = 146
        DT_DECIMAL = 14
        DT_FILETIME = 64
        DT_GUID = 72
        DT_I1 = 16
        DT_I2 = 2
        DT_I4 = 3
        DT_I8 = 20
        DT_IMAGE = 301
        DT_NTEXT = 303
        DT_NUMERIC = 131
        DT_R4 = 4
        DT_R8 = 5
        DT_STR = 129
        DT_TEXT = 302
        DT_UI1 = 17
        DT_UI2 = 18
        DT_UI4 = 19
        DT_UI8 = 21
        DT_WSTR = 130
    End Enum
#End Region

#Region "Email"

    ''' <summary>
    ''' Undefined (0) is the value of a field left at its default: no account type chosen.
    ''' </summary>
    Public Enum MailAccountTypeEnum
        Undefined = 0

        ''' <summary>
        ''' Pop3 Account Type
        ''' </summary>
        Pop3__For_Reading_Emails = 1

        ''' <summary>
        ''' Imap Account Type
        ''' </summary>
        IMAP__For_Reading_Emails = 2

        ''' <summary>
        ''' SMTP Account Type
        ''' </summary>
        SMTP__For_Sending_Emails = 3

    End Enum

    ''' <summary>
    ''' None is 0, so an unset field means no encryption.
    ''' </summary>
    Public Enum MailEncryptionTypeEnum
        None = 0
        TLS = 1
        SSL = 2
    End Enum

    ''' <summary>
    ''' A lower number means a higher priority. The values 0, 2 and 4 have no name, so a default
    ''' field of this type is none of the three members.
    ''' </summary>
    Public Enum MessagePriority
        High = 1
        Normal = 3
        Low = 5
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a default of 0 matches no source.
    ''' </summary>
    Public Enum MessageSourceEnum
        Direct_Input = 1
        File = 2
        Variable = 3
    End Enum

#End Region

#Region "Common Enums"

    ''' <summary>
    ''' Implicit numbering from None = 0 to SFTP__SSH_FTP_LEGACY = 5. The legacy entry sits last, so
    ''' adding a member anywhere except the end would renumber it.
    ''' </summary>
    Public Enum ConnectionTypeEnum
        None
        SFTP__SSH_FTP
        FTPS__FTP_over_implicit_TLS_or_SSL
        FTPES__FTP_over_explicit_TLS_or_SSL
        FTP
        SFTP__SSH_FTP_LEGACY
    End Enum

    ''' <summary>
    ''' Starts at 1, so a default field of this type is not a valid timer type.
    ''' </summary>
    Public Enum TimerType
        PauseFor = 1
        ExactDateTime = 2
        DateTimeVariable = 3
    End Enum

    Public Enum TimerFromEnum
        [Package] = 1
        TimerTask = 2
    End Enum

    ''' <summary>
    ''' The values follow the sign convention of Compare methods. A comparison result other than -1,
    ''' 0 or 1 needs Math.Sign before it is cast to this type.
    ''' </summary>
    Public Enum DateComparisonResult
        Earlier = -1
        Later = 1
        TheSame = 0
    End Enum

#End Region

#Region "Salesforce"

    ''' <summary>
    ''' Normal is 0 and is the default; the two bulk modes are 1 and 2.
    ''' </summary>
    Public Enum SalesForceDestinationMode
        Normal = 0
        Bulk = 1
        BulkZip = 2
    End Enum

    ''' <summary>
    ''' Implicit numbering from Insert = 0 to Delete = 3, so an unset field means Insert.
    ''' </summary>
    Public Enum SalesForceActionTypesEnum
        Insert
        Upsert
        Update
        Delete
    End Enum

#End Region

#Region "Compression"

    ''' <summary>
    ''' None is 0 and is the default; the formats are 1 to 4.
    ''' </summary>
    Public Enum CompressionTypeEnum
        None = 0
        Zip = 1
        GZip = 2
        Bz2 = 3
        Z = 4
    End Enum

    ''' <summary>
    ''' Named levels are spread over 0 to 9 with gaps. Casting an integer such as 5 gives a value
    ''' that is not a named member.
    ''' </summary>
    Public Enum CompressionLevelEnum
        None = 0
        Fast = 2
        Normal = 4
        Above_Normal = 6
        Maximum = 9
    End Enum

    ''' <summary>
    ''' None is 0, so an unset action does neither compression nor decompression.
    ''' </summary>
    Public Enum CompressionTaskActionEnum
        None = 0
        Compress = 1
        Decompress = 2
    End Enum

#End Region

#Region "SFTP"

    ''' <summary>
    ''' The members are grouped by kind, not by value; NotSet (0) means no action chosen, and the
    ''' actions cover 1 to 12 with no gaps. Add a new action with the next free number.
    ''' </summary>
    Public Enum TaskActionEnum
        NotSet = 0
        Upload_file_to_server = 1
        Upload_directory_to_server = 6
        Download_file_from_server = 2
        Download_directory_from_server = 7
        Create_directory_on_server = 3
        Delete_directory_on_server = 4
        Delete_directory_files_on_server = 10
        Delete_file_on_server = 5
        Check_if_file_exists_on_server = 8
        Get_list_of_files = 9
        Get_list_of_files_with_metadata = 11
        Rename_file = 12
    End Enum

    ''' <summary>
    ''' Implicit numbering from None = 0 to HTTP = 4.
    ''' </summary>
    Public Enum ProxyTypeEnum
        None
        SOCKS4
        SOCKS4A
        SOCKS5
        HTTP
    End Enum

    ''' <summary>
    ''' The values are 1, 3 and 4, with no member for 0 or 2. A cast from those numbers gives an
    ''' unnamed location.
    ''' </summary>
    <Serializable()>
    Public Enum SSISStorageLocation
        File_System = 1
        SQL_Server = 3
        SSIS_Catalog = 4
    End Enum

    ''' <summary>
    ''' AutoDetect is listed first but has the value 2. SSL3 is 0, so a field of this type left at
    ''' its default means SSL3, not AutoDetect.
    ''' </summary>
    Public Enum SFTPSSLVersion
        AutoDetect = 2
        SSL3 = 0
        TLS1 = 1
        ''' <summary>
        ''' Only the TLS 1.1 and TLS 1.2 members carry Description text.
        ''' </summary>
        <Description("TLS 1.1")> TLS1_1 = 3
        <Description("TLS 1.2")> TLS1_2 = 4
    End Enum

    ''' <summary>
    ''' ByPassword is 0 and is the default mode.
    ''' </summary>
    Public Enum SFTPAuthenticationMode
        ByPassword
        ByKeyFile
    End Enum

#End Region

#Region "Sharepoint"

    ''' <summary>
    ''' Premise is 0 and is the default; only the last member has a Description.
    ''' </summary>
    Public Enum SharepointDeploymentType
        Premise
        Online
        <Description("Claims Based Authentication")> ClaimsBasedAuthentication
    End Enum

    ''' <summary>
    ''' The values are not in declaration order: Update is 1 and Delete is 2.
    ''' </summary>
    Public Enum SharepointActionTypesEnum
        Create = 0
        Delete = 2
        Update = 1
    End Enum
#End Region

#Region "PGP"
    ''' <summary>
    ''' Numbering starts at 1, so a default field holds no action. The square brackets only escape
    ''' the names, which are used as written.
    ''' </summary>
    <Serializable()>
    Public Enum PGPTaskActionEnum
        [Encrypt_File] = 1
        [Decrypt_File] = 2
        [Create_Signature_File] = 3
        [Verify_File_Signature] = 4
    End Enum
#End Region

#Region "Cache Transform"
    ''' <summary>
    ''' Text_Value is 0, so an unset field means a typed-in value.
    ''' </summary>
    <Serializable()>
    Public Enum ValueStorageEnum
        <Description("Enter in a value")> Text_Value = 0
        <Description("Use an expression to define value")> [Expression] = 1
        <Description("Use a variable to define value")> [Variable] = 2
        <Description("Use a connection manager to define value")> Connection_Manager = 3
    End Enum
#End Region

#Region "Data Cleansing"
    ''' <summary>
    ''' The values are 1 and 2, with no member for 0.
    ''' </summary>
    <Serializable()>
    Public Enum OutputActionEnum
        <Description("Replace the column data with fixed data")> ReplaceColumn = 1
        <Description("Output the fixed data to a new output column")> NewOutputColumn = 2

    End Enum

    ''' <summary>
    ''' The values are spaced in tens, and declaration order differs from value order; for example,
    ''' ConvertBadDateTimeToSpecifiedValue = 150 is listed after 200. GroupName attributes sort
    ''' members into four groups. DateFormatChange, ConvertBadDateTimeToSpecifiedValue and NoAction
    ''' have no group. NoAction = 0 is the default.
    ''' </summary>
    <Serializable()>
    Public Enum DataCleansingActionEnum
        <Description("<No Action>")> NoAction = 0
        <Description("Convert string to proper case (Name, Address, Title, Sentence, User)")> <GroupName("CaseAndStandardization")> ProperCase = 10
        <Description("Trim all leading and trailing white-space characters")> <GroupName("TrimPlus")> TrimEx = 20
        <Description("Trim all leading white-space characters")> <GroupName("TrimPlus")> TrimExStart = 21
        <Description("Trim all trailing white-space characters")> <GroupName("TrimPlus")> TrimExEnd = 22
        <Description("Trim specified characters from start and end")> <GroupName("TrimPlus")> TrimCharacters = 30
        <Description("Trim specified characters from start")> <GroupName("TrimPlus")> TrimCharactersFromStart = 40
        <Description("Trim specified characters from end")> <GroupName("TrimPlus")> TrimCharactersFromEnd = 50
        <Description("Change date format")> DateFormatChange = 60
        <Description("Convert NULL value to user defined value")> <GroupName("NullHandler")> ConvertNULLToUserDefinedValue = 70
        <Description("Convert blank value to NULL")> <GroupName("NullHandler")> ConvertBlankToNULL = 80
        <Description("Convert blank value to user defined value")> <GroupName("NullHandler")> ConvertBlankToUserDefinedValue = 90
        <Description("Replace alpha/numeric/alphanumeric characters to user defined value")> <GroupName("ReplaceUnwantedCharacters")> AlphaNumericAction = 100
        <Description("Replace specified characters or words with user defined value")> <GroupName("ReplaceUnwantedCharacters")> ReplaceSpecifiedCharactersOrWords = 120
        <Description("Replace invalid characters that cannot be part of an Xml Document")> <GroupName("ReplaceUnwantedCharacters")> ReplaceInvalidXmlCharacters = 190
        <Description("Replace non-printable characters")> <GroupName("ReplaceUnwantedCharacters")> ReplaceNonPrintableCharacters = 200
        <Description("Replace bad date with user defined value")> ConvertBadDateTimeToSpecifiedValue = 150
        <Description("Replace matching regular expression pattern with user defined value")> <GroupName("RegExReplace")> RegXReplace = 170
        <Description("Extract data from input string using regular expression")> <GroupName("RegExReplace")> RegXExtract = 180
    End Enum
#End Region

#Region "Surrogate Key"

    ''' <summary>
    ''' The values are 1 and 2, so a default field matches neither mode.
    ''' </summary>
    <Serializable()>
    Public Enum SurrogateKeyExecutionMode
        ResetCounter = 1
        SaveCounterToDatabase = 2
    End Enum

#End Region

#Region "Upsert"
    ''' <summary>
    ''' Table is 0 and is the default access mode.
    ''' </summary>
    <Serializable()>
    Public Enum UpsertAccessModeEnum
        Table = 0
        TableFromVariable = 1
    End Enum

    <Serializable()>
    Public Enum UpsertMethod
        <Description("The standard Upsert method without a flag column")> Standard = 0
        <Description("Row Flag Compare - Upsert based on a column flag data")> RowFlagCompare = 1
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, with no member for 0.
    ''' </summary>
    <Serializable()>
    Public Enum UpsertUpdateMethod
        <Description("Bulk Update - Fastest update based on primary key. Update row count not available.")> BulkUpdate = 1
        <Description("Column Compare - Slower based on column values")> ColumnCompare = 2
        <Description("Timestamp Compare - Update based on timestamp value")> TimestampCompare = 3
        <Description("LastUpdate Compare - Update based on 'last update' column value")> LastUpdateCompare = 4
    End Enum

    <Serializable()>
    Public Enum UpsertDeleteMethod
        <Description("Remove rows from the destination table")> RemoveRows = 1
        <Description("Update a column in the destination table with a value")> MarkRowsAsDeleted = 2
    End Enum

#End Region

#Region "Xml Import Destination"


    ''' <summary>
    ''' Values 1 to 4; the two CDATA and XML variants have Descriptions for display.
    ''' </summary>
    <Serializable()>
    Public Enum XmlDestinationColumnStyle
        Element = 1
        Attribute = 2
        <Description("Element with CDATA")> Element_With_CData = 3
        <Description("Element with XML Data")> Element_With_XMLData = 4
    End Enum

    ''' <summary>
    ''' Members are declared in reverse value order; Output_Empty is 1, and 0 has no name.
    ''' </summary>
    <Serializable()>
    Public Enum XmlDestinationNullOption
        <Description("Replace null value with defined value")> Replace_Null_Value = 3
        <Description("Don't output attribute / element")> Dont_Output = 2
        <Description("Output empty attribute / element")> Output_Empty = 1
    End Enum

    ''' <summary>
    ''' There are no members for 0 or 3, and Unicode is 2 while UTF8 is 1, so the numbers do not
    ''' follow declaration order.
    ''' </summary>
    <Serializable()>
    Public Enum XmlDestinationOutputEncoding
        Unicode = 2
        UTF8 = 1
        UTF32 = 4
        ASCII = 5
    End Enum

#End Region

#Region "Advanced Execute Package Category Enums"

    ''' <summary>
    ''' Implicit numbering: Direct 0, Column 1, Variable 2.
    ''' </summary>
    <Serializable()>
    Public Enum ParameterTypeEnum
        [Direct]
        Column
        Variable

    End Enum

    ''' <summary>
    ''' Read-and-write is 3, which equals 1 Or 2. The enum has no Flags attribute, though, so each
    ''' member is a single choice.
    ''' </summary>
    <Serializable()>
    Public Enum AdvancedPackageMappingDirection
        <Description("Read variable from child package")> Read_Variable_Value_From_Child_Package = 1
        <Description("Write variable to child package")> Write_Variable_To_Child_Package = 2
        <Description("Read and write variable from child package")> Read_And_Write_Variable_From_Child_Package = 3
    End Enum

    ''' <summary>
    ''' Not_Set is 0, so an unset option means the SSIS default. Values 5 and 6 defer to the setting
    ''' on each column.
    ''' </summary>
    <Serializable()>
    Public Enum ErrorAndTruncationOption
        <Description("NotSet (Use SSIS Default)")> Not_Set = 0
        <Description("Ignore Failure (Output NULL)")> Ignore_And_Output_NULL = 1
        <Description("Redirect Row to Error Output")> Redirect_Row_to_Error_Output = 2
        <Description("Output Truncated Data (Only For String Datatypes)")> Output_Truncated_Data = 3
        <Description("Fail Component")> Fail_Component = 4
        <Description("Use the error disposition set on each column")> Use_ErrorRowDispositionSetting_OnProperty = 5
        <Description("Use the truncation disposition set on each column")> Use_TruncationRowDispositionSetting_OnProperty = 6
    End Enum

    <Serializable()>
    Public Enum SsisCatalogExecutionMode
        <Description("In Process - Download Package and execute locally")> InProcess = 1
        <Description("Out Of Process - Execute on server")> OutOfProcess = 2
    End Enum

#End Region

#Region "Address Parse"

    <Serializable()>
    Public Enum AddressParseCaseOutput
        <Description("Proper case")> [ProperCase] = 1
        <Description("Upper case")> [UpperCase] = 2
        <Description("No case formatting")> [None] = 3
    End Enum

    ''' <summary>
    ''' Unlike the enums around it, this one has no Serializable attribute, and only Ignore_failure
    ''' has a Description. Ignore_failure is 0 and is the default.
    ''' </summary>
    Public Enum NonParsableBehaviorEnum
        <Description("Ignore failures (low quality addresses will be skipped)")> Ignore_failure = 0
        Redirect_errors_to_error_output = 1
        Fail_component = 2
        Redirect_errors_to_non_parsable_output = 3
    End Enum

    ''' <summary>
    ''' Values 1 to 3, so 0 matches no action.
    ''' </summary>
    <Serializable()>
    Public Enum AddressOutputColumnAction
        <Description("Add New Column")> Add_New_Column = 1
        <Description("Replace Column")> Replace_Column = 2
        <Description("Do Not Output")> Do_Not_Output = 3
    End Enum

#End Region

End Class
