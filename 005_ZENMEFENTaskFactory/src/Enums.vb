Imports System.ComponentModel

''' <summary>
''' Container for the option enumerations, referred to as Enums.Xxx. Numbers are assigned
''' explicitly, and a stored or serialized value maps back to a member by its number, so renumbering
''' a member changes what existing settings mean. A field that was never set holds 0. In enums
''' without a 0 member, that value names no member.
''' </summary>
Public Class Enums
    <Serializable()>
    Public Enum AddressOutputColumnAction
        ''' <summary>
        ''' There is no 0 member, so an unset field of this type matches none of these three
        ''' actions.
        ''' </summary>
        <Description("Add New Column")> Add_New_Column = 1
        <Description("Replace Column")> Replace_Column = 2
        <Description("Do Not Output")> Do_Not_Output = 3
    End Enum

    ''' <summary>
    ''' Enumeration of the ways a string can be formatted
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum AddressParseCaseOutput
        <Description("Proper case")> ProperCase = 1
        <Description("Upper case")> UpperCase = 2
        <Description("No case formatting")> None = 3
    End Enum

    ''' <summary>
    ''' Enumeration of direction of variable. This is from perspective of parent package. Read = read value from child package into parent variable. Write = Write value from parent variable into child package variable.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum AdvancedPackageMappingDirection
        <Description("Read variable from child package")> Read_Variable_Value_From_Child_Package = 1
        <Description("Write variable to child package")> Write_Variable_To_Child_Package = 2
        <Description("Read and write variable from child package")> Read_And_Write_Variable_From_Child_Package = 3
    End Enum

    ''' <summary>
    ''' Levels use a 0 to 9 scale with gaps. Casting an unlisted number such as 3 still gives a
    ''' value of this type, but not a named member.
    ''' </summary>
    Enum CompressionLevelEnum
        None = 0
        Fast = 2
        Normal = 4
        Above_Normal = 6
        Maximum = 9
    End Enum

    Enum CompressionTaskActionEnum
        Compress = 1
        Decompress = 2
    End Enum

    Enum CompressionTypeEnum
        Zip = 1
        GZip = 2
        Bz2 = 3
        Z = 4
    End Enum

    Enum ConnectionTypeEnum
        None = 0
        SFTP__SSH_FTP = 1                      'SFTP = Secure File Transfer Protocol is a secure version of File Transfer Protocol (FTP), which facilitates data access and data transfer over the secure Shell on most Unix versions, since it is based on the Secure Shell protocol. Short for Secure File Transfer Protocol, SFTP is a separate protocol packaged with SSH3, that works in a fashion similar to SCP1, which also utilizes SSH for security.

        FTPS__FTP_over_implicit_TLS_or_SSL = 2 'FTPS = File Transfer Protocol Secure , FTPS is sometimes referred to as "FTP Secure", although such an abbreviation may also be used for FTP via SSH. FTPS describes a group of data transferring protocols that are simply standard FTP (File Transfer Protocol) extended with the ability to use the Transport Layer Security (TLS) and the Secure Sockets Layer (SSL) cryptographic protocols. This promises a much more secure transfer than using standard FTP.

        FTPES__FTP_over_explicit_TLS_or_SSL = 3

        FTP = 4

        ''' <summary>
        ''' This is a separate member from SFTP__SSH_FTP = 1 with its own number, so the two stay
        ''' distinguishable in stored settings.
        ''' </summary>
        SFTP__SSH_FTP_LEGACY = 5               'SFTP = Secure File Transfer Protocol is a secure version of File Transfer Protocol (FTP), which facilitates data access and data transfer over the secure Shell on most Unix versions, since it is based on the Secure Shell protocol. Short for Secure File Transfer Protocol, SFTP is a separate protocol packaged with SSH3, that works in a fashion similar to SCP1, which also utilizes SSH for security.

    End Enum

    <Serializable()>
    Public Enum DataCleansingActionEnum
        ''' <summary>
        ''' As the 0 member, NoAction is what an unset field of this type reads as.
        ''' </summary>
        <Description("<No Action>")> NoAction = 0
        ''' <summary>
        ''' Values step by tens with gaps and are not listed in numeric order: 150, 170 and 180 come
        ''' after 190 and 200. The number identifies the action, not the position. Members that
        ''' share a GroupName belong together, and some members have no group.
        ''' </summary>
        <Description("Convert string to proper case (Name, Address, Title, Sentence, User)"), GroupName("CaseAndStandardization")> ProperCase = 10
        <Description("Trim all leading and trailing white-space characters"), GroupName("TrimPlus")> TrimEx = 20
        <Description("Trim all leading white-space characters"), GroupName("TrimPlus")> TrimExStart = 21
        <Description("Trim all trailing white-space characters"), GroupName("TrimPlus")> TrimExEnd = 22
        <Description("Trim specified characters from start and end"), GroupName("TrimPlus")> TrimCharacters = 30
        <Description("Trim specified characters from start"), GroupName("TrimPlus")> TrimCharactersFromStart = 40
        <Description("Trim specified characters from end"), GroupName("TrimPlus")> TrimCharactersFromEnd = 50
        <Description("Change date format")> DateFormatChange = 60
        <Description("Convert NULL value to user defined value"), GroupName("NullHandler")> ConvertNULLToUserDefinedValue = 70
        <Description("Convert blank value to NULL"), GroupName("NullHandler")> ConvertBlankToNULL = 80
        <Description("Convert blank value to user defined value"), GroupName("NullHandler")> ConvertBlankToUserDefinedValue = 90
        <Description("Replace alpha/numeric/alphanumeric characters to user defined value"), GroupName("ReplaceUnwantedCharacters")> AlphaNumericAction = 100
        <Description("Replace specified characters or words with user defined value"), GroupName("ReplaceUnwantedCharacters")> ReplaceSpecifiedCharactersOrWords = 120
        <Description("Replace invalid characters that cannot be part of an Xml Document"), GroupName("ReplaceUnwantedCharacters")> ReplaceInvalidXmlCharacters = 190
        <Description("Replace non-printable characters"), GroupName("ReplaceUnwantedCharacters")> ReplaceNonPrintableCharacters = 200
        <Description("Replace bad date with user defined value")> ConvertBadDateTimeToSpecifiedValue = 150
        <Description("Replace matching regular expression pattern with user defined value"), GroupName("RegExReplace")> RegXReplace = 170
        <Description("Extract data from input string using regular expression"), GroupName("RegExReplace")> RegXExtract = 180
    End Enum

    ''' <summary>
    ''' The values follow DateTime.Compare's sign convention: negative for earlier, zero for the
    ''' same, positive for later. That method only promises the sign, not exactly -1 or 1.
    ''' </summary>
    Public Enum DateComparisonResult
        Earlier = -1
        Later = 1
        TheSame = 0
    End Enum

    ''' <summary>
    ''' The members are not in numeric order, and there is no 0 member. GetSQLServerDataType has a
    ''' case for every member except DT_FILETIME.
    ''' </summary>
    Enum DataTypeEnum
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

    ''' <summary>
    ''' Enumeration for the ways an upsert destination will handle errors or truncation
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Enum ErrorAndTruncationOption
        ''' <summary>
        ''' Not_Set is 0, so an unset field of this type means "use the SSIS default".
        ''' </summary>
        <Description("NotSet (Use SSIS Default)")> Not_Set = 0
        <Description("Ignore Failure (Output NULL)")> Ignore_And_Output_NULL = 1
        <Description("Redirect Row to Error Output")> Redirect_Row_to_Error_Output = 2
        <Description("Output Truncated Data (Only For String Datatypes)")> Output_Truncated_Data = 3
        <Description("Fail Component")> Fail_Component = 4
    End Enum


    Enum LookupCacheMultipleMatchPolicy
        ''' <summary>
        ''' As the 0 member, Use_First_Value is what an unset policy reads as.
        ''' </summary>
        Use_First_Value = 0
        Use_Last_Value = 1
        Report_Error = 2
    End Enum

    Enum MailAccountTypeEnum
        Pop3__For_Reading_Emails = 1
        IMAP__For_Reading_Emails = 2
        SMTP__For_Sending_Emails = 3
    End Enum

    Enum MailEncryptionTypeEnum
        None = 0
        TLS = 1
        SSL = 2
    End Enum

    ''' <summary>
    ''' EmailMessage.Priority is an Integer that starts at 0, which is none of these values.
    ''' </summary>
    Public Enum MessagePriority
        High = 1
        Normal = 3
        Low = 5
    End Enum

    Enum MessageSourceEnum
        Direct_Input = 1
        File = 2
        Variable = 3
    End Enum

    Enum NonParsableBehaviorEnum
        ''' <summary>
        ''' Ignore_failure is the only member with a Description, and as the 0 member it is also the
        ''' unset value.
        ''' </summary>
        <Description("Ignore failures (low quality addresses will be skipped)")> Ignore_failure = 0
        Redirect_errors_to_error_output = 1
        Fail_component = 2
        Redirect_errors_to_non_parsable_output = 3
    End Enum

    ''' <summary>
    ''' Output Action Enumeration for Odd fixed width file writer
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum OutputActionEnum
        <Description("Replace the column data with fixed data")> ReplaceColumn = 1
        <Description("Output the fixed data to a new output column")> NewOutputColumn = 2
    End Enum

    ''' <summary>
    ''' enumeration of the PGP functions that can be performed
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum PGPTaskActionEnum
        Encrypt_File = 1
        Decrypt_File = 2
        Create_Signature_File = 3
        Verify_File_Signature = 4
    End Enum


    ''' <summary>
    ''' enumeration which lists the types of values that can be in String Manipulation, SQL Task, PGP Task, SSIS Execute Task
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum ParameterTypeEnum
        ''' <summary>
        ''' Direct is 0, so an unset parameter type reads as Direct.
        ''' </summary>
        Direct = 0
        Column = 1
        Variable = 2
    End Enum

    Enum ProxyTypeEnum
        None = 0
        SOCKS4 = 1
        SOCKS4A = 2
        SOCKS5 = 3
        HTTP = 4
    End Enum

    Enum SFTPAuthenticationMode
        ''' <summary>
        ''' ByPassword is 0, so an unset mode authenticates by password.
        ''' </summary>
        ByPassword = 0
        ByKeyFile = 1
    End Enum

    ''' <summary>
    ''' AutoDetect is listed first but is numbered 2. The unset value 0 is SSL3, not AutoDetect.
    ''' TLS1_1 and TLS1_2 come after it at 3 and 4.
    ''' </summary>
    Public Enum SFTPSSLVersion
        AutoDetect = 2
        SSL3 = 0
        TLS1 = 1
        <Description("TLS 1.1")> TLS1_1 = 3
        <Description("TLS 1.2")> TLS1_2 = 4
    End Enum

    Public Enum SQLExecuteMode
        ''' <summary>
        ''' DirectSQL is 0, so an unset mode reads as DirectSQL.
        ''' </summary>
        DirectSQL = 0
        Variable = 1
        ColumnDirectSQL = 2
        ColumnFilePath = 3
    End Enum

    ''' <summary>
    ''' Enumeration of storage locations for SSIS package. 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum SSISStorageLocation
        ''' <summary>
        ''' There is no member for 2, and none for 0.
        ''' </summary>
        File_System = 1
        SQL_Server = 3
    End Enum

    Enum SalesForceActionTypesEnum
        ''' <summary>
        ''' Insert is 0, so an unset action reads as Insert.
        ''' </summary>
        Insert = 0
        Upsert = 1
        Update = 2
        Delete = 3
    End Enum

    Enum SalesForceDestinationMode
        Normal = 0
        Bulk = 1
        BulkZip = 2
    End Enum

    Enum SharepointDeploymentType
        Premise = 0
        Online = 1
        <Description("Claims Based Authentication")> ClaimsBasedAuthentication = 2
    End Enum

    Enum SharepointActionTypesEnum
        ''' <summary>
        ''' Delete is listed before Update but is numbered 2. Create is 0 and is the unset value.
        ''' </summary>
        Create = 0
        Delete = 2
        Update = 1
    End Enum

    <Serializable()>
    Public Enum SsisCatalogExecutionMode
        <Description("In Process - Download Package and execute locally")> InProcess = 1
        <Description("Out Of Process - Execute on server")> OutOfProcess = 2
    End Enum

    ''' <summary>
    ''' enumeration to determine how the SurrogateKey task will handle the condition where the maximum SurrogateKey number is exceeded. Will need to reset to 1 and 
    ''' start incrementing again, or save the counter to a database table so that multiple counters won't be needed when table has too many rows
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum SurrogateKeyExecutionMode
        ResetCounter = 1
        SaveCounterToDatabase = 2
    End Enum

    ''' <summary>
    ''' The numbers do not follow the listed order, for example 6 and 7 sit between 1 and 2. There
    ''' is no 0 member.
    ''' </summary>
    Public Enum TaskActionEnum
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

    Enum TimerFromEnum
        Package = 1
        TimerTask = 2
    End Enum

    Enum TimerType
        PauseFor = 1
        ExactDateTime = 2
        DateTimeVariable = 3
    End Enum

    ''' <summary>
    ''' enumeration of how the upsert task will delete records in the destination table that are not present in the lookup table
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Enum UpsertDeleteMethod
        <Description("Remove rows from the destination table")> RemoveRows = 1
        <Description("Update a column in the destination table with a value")> MarkRowsAsDeleted = 2
    End Enum

    <Serializable()>
    Enum UpsertMethod
        ''' <summary>
        ''' Standard is 0, so an unset method reads as Standard.
        ''' </summary>
        <Description("The standard Upsert method without a flag column")> Standard = 0
        <Description("Row Flag Compare - Upsert based on a column flag data")> RowFlagCompare = 1
    End Enum

    <Serializable()>
    Enum ValueStorageEnum
        ''' <summary>
        ''' Text_Value is 0, so an unset storage option reads as a typed-in value.
        ''' </summary>
        <Description("Enter in a value")> Text_Value = 0
        <Description("Use an expression to define value")> Expression = 1
        <Description("Use a variable to define value")> Variable = 2
        <Description("Use a connection manager to define value")> Connection_Manager = 3
    End Enum

    <Serializable()>
    Public Enum XmlDestinationColumnStyle
        Element = 1
        Attribute = 2
        <Description("Element with CDATA")> Element_With_CData = 3
        <Description("Element with XML Data")> Element_With_XMLData = 4
    End Enum

    <Serializable()>
    Public Enum XmlDestinationNullOption
        ''' <summary>
        ''' Listed in descending order. The numbers, not the positions, identify each option.
        ''' </summary>
        <Description("Replace null value with defined value")> Replace_Null_Value = 3
        <Description("Don't output attribute / element")> Dont_Output = 2
        <Description("Output empty attribute / element")> Output_Empty = 1
    End Enum

    <Serializable()>
    Public Enum XmlDestinationOutputEncoding
        ''' <summary>
        ''' The values are not in listed order, and 3 is not used.
        ''' </summary>
        Unicode = 2
        UTF8 = 1
        UTF32 = 4
        ASCII = 5
    End Enum
    ''' <summary>
    ''' Enumeration for the ways the upsert task update task will check for differences to update records in the destination table
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Enum UpsertUpdateMethod
        <Description("Bulk Update - Fastest update based on primary key. Update row count not available.")> BulkUpdate = 1
        <Description("Column Compare - Slower based on column values")> ColumnCompare = 2
        <Description("Timestamp Compare - Update based on timestamp value")> TimestampCompare = 3
        <Description("LastUpdate Compare - Update based on 'last update' column value")> LastUpdateCompare = 4
    End Enum

    <Serializable()>
    Public Enum UpsertAccessModeEnum
        ''' <summary>
        ''' Table is 0, so an unset access mode reads as Table.
        ''' </summary>
        Table = 0
        TableFromVariable = 1
    End Enum

End Class
