Option Strict On
Option Explicit On

Public Module Enums
#Region "Enums"
	''' <summary>
	''' Values equal the release year, so versions can be compared with &lt; and &gt;. Unknown =
	''' 0 sorts below every release.
	''' </summary>
	Public Enum enumSQLVersion
           Unknown = 0
		SQL2005 = 2005
		SQL2008 = 2008
           SQL2012 = 2012
           SQL2014 = 2014
           SQL2016 = 2016
           SQL2017 = 2017
           ' The names the SSIS parts use for the same versions.
           SQL_2005 = SQL2005
           SQL_2008 = SQL2008
           SQL_2012 = SQL2012
	End Enum

	Public Enum enumLanguage
           CS = 0
           VB = 1
           CSharp = CS
	End Enum

       Public Enum enumOperator
           opPlus = 0
           opMinus = 1
           opMultiply = 2
           opDevide = 3
           opAppend = 4
       End Enum

       ''' <summary>
       ''' The enum that represents a supported syntax expression language.
       ''' </summary>
       ''' <remarks></remarks>
       Public Enum enumExpressionLanguage
           ''' <summary>
           ''' Unknown = 0 is what an unassigned field of this type holds.
           ''' </summary>
           Unknown = 0
           PCExpression = 1
           ISExpression = 2
           VBNet = 3
           CSharp = 4
           ''' <summary>
           ''' The names the SSIS parts pass: the expression a user writes is PowerCenter-style
           ''' (PowerCenter, Friendly, SQL), and the SSIS side is the VB.NET code that AsmGen compiles.
           ''' </summary>
           PowerCenter = PCExpression
           ifPowerCenter = PCExpression
           Friendly = PCExpression
           SQL = PCExpression
           SSIS = VBNet
           ifSSIS = VBNet
       End Enum

	''' <summary>
	''' No explicit values are given, so members number from 0 in declaration order and none =
	''' 0. Inserting a member shifts the value of every member after it.
	''' </summary>
	Public Enum enumTokenType
           none
           end_of_formula
           operator_plus_unary
           operator_minus_unary
           operator_plus
           operator_minus
           operator_mul
           operator_div
           operator_mod
           comma
           dot
           open_parenthesis
           close_parenthesis
           'compare
           operator_gt
           operator_gtgt
           operator_gte
           operator_eq
           operator_ne
           operator_lt
           operator_ltlt
           operator_lte
           ' logical
           operator_and
           operator_or
           operator_not
           ' character
           operator_like
           operator_xor
           operator_concat
           ' values
           value_null
           value_identifier  ' generic identifier, will be resolved during semantic check
           value_function
           value_constant
           value_number
           value_string
           value_date
           value_variable
           value_connection
           ' spaces
           whitespace
           comment
           align_left
	End Enum

       ''' <summary>
       ''' The data type as defined in Flat File Connection Manager
       ''' </summary>
       ''' <remarks></remarks>
       Public Enum ExpressionFieldDataType
           ''' <summary>
           ''' The negative codes match the hex notes when read as an unsigned byte: -10 is 256 -
           ''' 10 = 246 = 0xF6.
           ''' </summary>
           DT_NTEXT = -10 '0xF6 unicode string
           DT_NSTRING = -9 '0xF7 unicode string
           DT_WCHAR = -8 '0xF8 string
           DT_BIT = -7 '0xF9 boolean

           ''' <summary>
           ''' As a 32-bit value, -6 is &amp;HFFFFFFFA, the form the notes below use.
           ''' </summary>
           DT_TINYINT = -6 '(&HFFFFFFFA)

           DT_BIGINT = -5 '(&HFFFFFFFB)

           '/* -0xFC(-4) is reserved to mean DT_BYTES and should not be used.*/
           DT_BYTE = -4 '(&HFFFFFFFC)

           '/* variable-length, $ binary data, stream or bytes*/
           DT_VARBINARY = -3 '(&HFFFFFFFD)

           '/* fixed-length, $ binary data, stream or bytes*/
           DT_BINARY = -2 '(&HFFFFFFFE)


           '/* -0x1(-1) is reserved to mean DT_TEXT and should not be used.*/
           DT_TEXT = -1 '(&HFFFFFFFF)


           '/* string*/
           DT_CHAR = 1


           '/* fixed-length, $ numeric, values with precision up to 38 decimals (precision, scale)*/
           DT_NUMERIC = 2

           '/* fixed-length, $ numeric, values with precision up to 28 decimals (precision, scale)*/
           DT_DECIMAL = 3

           '/* 32-bit-signed integer*/
           DT_INTEGER = 4

           '/* 16-bit-signed integer*/
           DT_SMALLINT = 5

           '/* 32-bit, $ precision, floating-point value*/
           DT_FLOAT = 6

           '/* 32-bit, $ precision, floating-point value*/
           DT_REAL = 7

           '/* 64-bit, $ precision, floating-point value*/
           DT_DOUBLE = 8

           '/* Date - month, day, year - using the Gregorian Calendar*/
           DT_DATE = 9

           '/* Time - hour, minute, second*/
           DT_TIME = 10

           '/* date and time*/
           DT_DATETIME = 11


           '/* Unicode string */
           DT_STRING = 12

           '/* FF only. The difference is how the Conn Mgr writes the data*/
           DT_MONEY = 90  '; /* SSDTp9 - added to support Source of DT_CY. Type semantics are otherwise the same as DT_NUMERIC*/


           'Flat File Specific
           DT_FLATFILE_STRING = 90 * 100 + 1
           ''' <summary>
           ''' Flat-file members are 90 * 100 plus an offset (9001, 9002, 9004), which keeps them
           ''' above every other code in this enum.
           ''' </summary>
           DT_FLATFILE_DECIMAL = 90 * 100 + 2
           DT_FLATFILE_NSTRING = 90 * 100 + 4

       End Enum
#End Region 'Enums

       ''' <summary>
       ''' The constant type that represents a updatable enum 
       ''' </summary>
       ''' <remarks>
       ''' This enum is used by ExpressionFieldInfo object
       ''' </remarks>
       Public Enum enumConstType
           ''' <summary>
           ''' Members start at 1, so a field left at its default 0 matches none of them.
           ''' </summary>
           tLiteral = 1
           tNumber = 2
           tBool = 3
           tIdentifier = 4
       End Enum

       ''' <summary>
       ''' SSIS DataType
       ''' </summary>
       Public Enum SSISDataType
           ''' <summary>
           ''' Members are not declared in value order, so look them up by name, not by position.
           ''' </summary>
           DT_BOOL = 11
           ''' <summary>
           ''' Or is bitwise here: &amp;H4000 Or 11 = &amp;H400B = 16395, which is the base code
           ''' with the by-reference flag set.
           ''' </summary>
           DT_BYREF_BOOL = (&H4000 Or DT_BOOL) ' = 0x400b,
           DT_BYREF_CY = (&H4000 Or 6) ' = 0x4006,
           DT_BYREF_DATE = (&H4000 Or 7)
           ' = 0x4007,
           DT_BYREF_DBDATE = (&H4000 Or 133) ' = 0x4085,
           DT_BYREF_DBTIME = (&H4000 Or 134) ' = 0x4086,
           DT_BYREF_DBTIME2 = (&H4000 Or 136) ' = 0x4088,
           DT_BYREF_DBTIMESTAMP = (&H4000 Or 135) ' = 0x4087,
           DT_BYREF_DBTIMESTAMP2 = (&H4000 Or 138) ' = 0x408a,
           DT_BYREF_DECIMAL = (&H4000 Or 14)
           ' = 0x400e,
           DT_BYREF_FILETIME = (&H4000 Or 64) ' = 0x4040,
           DT_BYREF_DBTIMESTAMPOFFSET = (&H4000 Or 137) ' = 0x4089,
           DT_BYREF_GUID = (&H4000 Or 72) ' = 0x4048,
           DT_BYREF_I1 = (&H4000 Or 16)
           ' = 0x4010,
           DT_BYREF_I2 = (&H4000 Or 2)
           ' = 0x4002,
           DT_BYREF_I4 = (&H4000 Or 3)
           ' = 0x4003,
           DT_BYREF_I8 = (&H4000 Or 20)
           ' = 0x4014,
           DT_BYREF_NUMERIC = (&H4000 Or 131) ' = 0x4083,
           DT_BYREF_R4 = (&H4000 Or 4)
           ' = 0x4004,
           DT_BYREF_R8 = (&H4000 Or 5)
           ' = 0x4005,
           DT_BYREF_UI1 = (&H4000 Or 17)
           ' = 0x4011,
           DT_BYREF_UI2 = (&H4000 Or 18)
           ' = 0x4012,
           DT_BYREF_UI4 = (&H4000 Or 19)
           ' = 0x4013,
           DT_BYREF_UI8 = (&H4000 Or 21)
           ' = 0x4015,
           DT_BYTES = 128 ' = 0x80,
           DT_CY = 6
           ' = 6,
           DT_DATE = 7
           ' = 7,
           DT_DBDATE = 133 ' = 0x85,
           DT_DBTIME = 134 ' = 0x86,
           DT_DBTIME2 = 145 ' = 0x91,
           DT_DBTIMESTAMP = 135 ' = 0x87,
           DT_DBTIMESTAMP2 = 304 ' = 0x130,
           DT_DECIMAL = 14
           ' = 14,
           DT_OBJECT = -2
           ' = 0xfffffffe,
           DT_EMPTY = 0
           ' = 0,
           DT_FILETIME = 64 ' = 0x40,
           DT_DBTIMESTAMPOFFSET = 146 ' = 0x92,
           DT_GUID = 72 ' = 0x48,
           DT_I1 = 16
           ' = 0x10,
           DT_I2 = 2
           ' = 2,
           DT_I4 = 3
           ' = 3,
           DT_I8 = 20
           ' = 0x14,
           DT_IMAGE = 301 ' = 0x12d,
           DT_NTEXT = 303 ' = 0x12f,
           DT_NULL = 1
           ' = 1,
           DT_NUMERIC = 131 ' = 0x83,
           DT_R4 = 4
           ' = 4,
           DT_R8 = 5
           ' = 5,
           DT_STR = 129 ' = 0x81,
           DT_TEXT = 302 ' = 0x12e,
           DT_UI1 = 17
           ' = 0x11,
           DT_UI2 = 18
           ' = 0x12,
           DT_UI4 = 19
           ' = 0x13,
           DT_UI8 = 21
           ' = 0x15,
           DT_WSTR = 130 ' = 0x82,
       End Enum

   End Module

   ''' <summary>
   ''' Equal = 0 is the default of an unassigned field.
   ''' </summary>
   Public Enum ExpressionAssertAction
       Equal = 0
       NotEqual = 1
   End Enum
