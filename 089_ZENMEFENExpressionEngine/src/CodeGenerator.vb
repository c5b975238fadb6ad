' Builds Visual Basic source text for the helper members of a generated expression class,
' appending each member as lines to a StringBuilder the caller supplies. The settings given to
' CreateInstance decide what is written: test mode replaces the database, lookup, repository and
' error bodies with stubs, debug and data-flow mode shape MessageBox, and aggregation support with
' its cache size controls the aggregate helpers. Add_CommonFunctions writes the members every
' generated class gets, while AddFunction writes the extra members for one function name after
' passing it through NormalizeFunName. The only state kept between calls is a flag that lets the
' shared cached-connection helper be written once, whichever of EXECUTESQL or QUERYVALUE asks for
' it first. The emitted text calls members it does not declare, such as Internal_SUM,
' Internal_GetCachedWriter, __rowCount, __buffer, Vars and MetaData, so it compiles only inside a
' class that provides them.
Imports System.Text

''' <summary>
''' Holds generation settings that the constructor copies once and nothing changes afterwards, so
''' the output for a given name depends only on those settings and, for the cached-connection
''' helper, on whether this instance already wrote it.
''' </summary>
Friend Class CodeGenerator

    ''' <summary>
    ''' Set once the cached DB connection members have been written and never reset, so one instance
    ''' should feed one generated class: a second class built with the same instance would get
    ''' EXECUTESQL or QUERYVALUE bodies calling a GetCachedDBConnection it never received.
    ''' </summary>
    Private _parameterCommonAdded As Boolean
    Private _lang As Enums.enumExpressionLanguage
    Private _defaultDateFormat As String
    Private _isDebugMode As Boolean
    Private _isDataFlowMode As Boolean
    Private _supportAggregation As Boolean
    Private _testMode As Boolean
    ''' <summary>
    ''' Used as the upper bound of the emitted aggregate cache arrays; VB array bounds are
    ''' inclusive, so a value of 10 yields 11 slots, indices 0 to 10.
    ''' </summary>
    Private _maxAggrCachSize As Integer


    ''' <summary>
    ''' The only way to build a generator, since the constructor is private; the arguments are
    ''' packed into a CodeGeneratorParams and then unpacked again field by field.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal plang As Enums.enumExpressionLanguage, ByVal pDefaultDateFormat As String, ByVal pDebugMode As Boolean, pDataFlowMode As Boolean, ByVal pTestMode As Boolean, ByVal supportAggr As Boolean, maxAggrCacheSize As Int32) As CodeGenerator
        Return New CodeGenerator(New CodeGeneratorParams(plang, pDefaultDateFormat, pDebugMode, pDataFlowMode, pTestMode, supportAggr, maxAggrCacheSize))
    End Function

    Private Sub New(ByVal codeGeneratorParams As CodeGeneratorParams)
        _testMode = codeGeneratorParams.TestMode
        _lang = codeGeneratorParams.Language
        _defaultDateFormat = codeGeneratorParams.DefaultDateFormat
        _isDebugMode = codeGeneratorParams.IsDebugMode
        _isDataFlowMode = codeGeneratorParams.IsDataFlowMode
        _supportAggregation = codeGeneratorParams.SupportAggr
        _maxAggrCachSize = codeGeneratorParams.MaxAggrCachSize
    End Sub

    Public Shared Function NormalizeFunName(ByVal funName As String) As String
        ' Folds the three spellings of each AES function onto one canonical name and lower-cases
        ' everything else, so "AESDecrypt" becomes "aes_decrypt" and "RowNum" becomes "rownum";
        ' AddFunction relies on this to reach one generator per function family. funName must not
        ' be Nothing, because ToLower is called on it.
        Select Case funName.ToLower()
            Case "encrypt", "aes_encrypt", "aesencrypt"
                funName = "aes_encrypt"
            Case "decrypt", "aes_decrypt", "aesdecrypt"
                funName = "aes_decrypt"
        End Select
        Return funName.ToLower()

    End Function

#Region "Common Function"

    ''' <summary>
    ''' Writes the members shared by every generated class in a fixed order: constants, events and
    ''' dictionaries first, which the later helpers refer to; the aggregate helpers only when
    ''' aggregation support was requested; then MessageBox, the Fire helpers and ROWNUM.
    ''' </summary>
    Public Sub Add_CommonFunctions(ByVal sb As StringBuilder)
        Add_Common_GlobalDeclare(sb)
        If _supportAggregation Then Add_Common_Function_Aggregator(sb)

        Add_Common_Function_Utility(sb)
        Add_Common_Function_ROWNUM(sb)
    End Sub

    Private Sub Add_Common_GlobalDeclare(ByVal sb As StringBuilder)
        ' Error builds its exception message with the same skip-row text as a literal instead of
        ' this constant, so changing one without the other makes the two markers differ.
        sb.AppendLine(String.Format("        Public Const SKIP_ROW_MSG_PREFIX As String = ""{0}""", "$$--SKIP-ROW--$$"))
        sb.AppendLine(String.Format("        Public Const ABORT_DFT_MSG_PREFIX As String = ""{0}""", "$$--ABORT-DFT--$$"))
        sb.AppendLine("        Public Event OnInformation(ByVal msg As String)")
        sb.AppendLine("        Public Event OnWarning(ByVal msg As String)")
        sb.AppendLine("        Public Event OnError(ByVal msg As String)")
        ' __algDictAES is handed to every AES wrapper and __fileWriters to every file-writing
        ' helper, so one dictionary of each lives with the generated object and is shared by all
        ' calls to those helpers.
        sb.AppendLine("        Private __algDictAES As New System.Collections.Generic.Dictionary(Of String, Object)")
        sb.AppendLine("        Private __fileWriters As New System.Collections.Generic.Dictionary(Of String, System.IO.StreamWriter)")
    End Sub

    Private Sub Add_Common_Function_Aggregator(ByVal sb As StringBuilder)
        ' Each aggregate call passes a funCacheIdx that picks its slot in __aggrcache, so the
        ' index must lie between 0 and the cache size inclusive; AVG is the only aggregate that
        ' also gets __aggrcache2, a second array indexed the same way.
        sb.AppendLine("        Private __aggrcache(" & _maxAggrCachSize & ") As Object")
        sb.AppendLine("        Private __aggrcache2(" & _maxAggrCachSize & ") As Object")

        ' GROUPNUM and GROUPROWNUM only read __grpCount and __rowCountForGrp of the generated
        ' class; nothing written here updates those counters.
        sb.AppendLine("        Public Function GROUPNUM() As Int64")
        sb.AppendLine("            Return __grpCount")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function GROUPROWNUM() As Int64")
        sb.AppendLine("            Return __rowCountForGrp")
        sb.AppendLine("        End Function")

        ' Each aggregate comes as a pair: the two-argument form passes True as the condition so
        ' every row counts, and the three-argument form forwards the caller's condition to the
        ' same Internal_ routine and cache slot.
        sb.AppendLine("        Public Function SUM(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_SUM(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function SUM(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_SUM(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function COUNT(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_COUNT(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function COUNT(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_COUNT(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function FIRST(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_FIRST(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function FIRST(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_FIRST(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function LAST(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_LAST(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function LAST(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_LAST(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function MIN(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_MIN(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function MIN(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_MIN(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function MAX(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_MAX(__aggrcache,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function MAX(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_MAX(__aggrcache,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function AVG(ByVal funCacheIdx As Integer, ByVal val As Object) As Object")
        sb.AppendLine("            Return Internal_AVG(__aggrcache,__aggrcache2,funCacheIdx,val,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function AVG(ByVal funCacheIdx As Integer, ByVal val As Object, ByVal condition As Object) As Object")
        sb.AppendLine("            Return Internal_AVG(__aggrcache,__aggrcache2,funCacheIdx,val,condition)")
        sb.AppendLine("        End Function")


    End Sub

    Private Sub Add_Common_Function_Utility(ByVal sb As StringBuilder)
        ' The one-argument form forwards with condition True, so it behaves as an unconditional
        ' message.
        sb.AppendLine("        Public Function MessageBox(ByVal msg As String) As Integer")
        sb.AppendLine("            Return MessageBox(msg,True)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function MessageBox(ByVal msg As String, ByVal condition As Boolean) As Integer")
        ' Outside debug mode the emitted body holds only the Return, so MessageBox shows nothing
        ' yet still yields a value that can sit inside any expression.
        If _isDebugMode Then
            sb.AppendLine("            If condition Then")
            If Not _isDataFlowMode Then
                sb.AppendLine("                Microsoft.VisualBasic.Interaction.MsgBox(msg, MsgBoxStyle.OkOnly, ""TaskFactory - Debug Message"")")
            Else
                ' In data-flow mode the box asks Yes or No, and a No answer throws, which ends
                ' processing of the current row's expression; a Yes falls through to the Return
                ' like the plain OK box does.
                sb.AppendLine("                msg = msg & vbCrLf & vbCrLf & ""Continue DEBUGGING ??? Click [No] to stop processing current dataflow.""")
                sb.AppendLine("                If Microsoft.VisualBasic.Interaction.MsgBox(msg, MsgBoxStyle.YesNo, ""TaskFactory - Debug Message"") = MsgBoxResult.No Then")
                sb.AppendLine("                    Throw New Exception(""User cancelled debugging of current dataflow"")")
                sb.AppendLine("                End If")

            End If
            sb.AppendLine("            End If")
        End If
        ' Every path that does not throw ends here, so callers get MsgBoxResult.Yes whether or not
        ' a box was shown.
        sb.AppendLine("            Return MsgBoxResult.Yes")
        sb.AppendLine("        End Function")

        ' Each Fire helper raises its event with the message unchanged and returns True, so it can
        ' be used as a value inside an expression.
        sb.AppendLine("        Public Function FireInfo(ByVal msg As String) As Boolean")
        sb.AppendLine("            RaiseEvent OnInformation(msg)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function FireError(ByVal msg As String) As Boolean")
        sb.AppendLine("            RaiseEvent OnError(msg)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function FireWarning(ByVal msg As String) As Boolean")
        sb.AppendLine("            RaiseEvent OnWarning(msg)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")

    End Sub

    ''' <summary>
    ''' Emits one RaiseEvent statement at method-body indent with msg placed inside a string literal
    ''' as it is, so msg must not contain a double quote; the INFO, WARNING or ERROR prefix is added
    ''' here, unlike in the Fire helpers.
    ''' </summary>
    Public Sub InsertInfoEvent(ByVal sb As StringBuilder, ByVal msg As String)
        sb.AppendLine(String.Format("            RaiseEvent OnInformation(""INFO: {0}"")", msg))
    End Sub
    Public Sub InsertWarningEvent(ByVal sb As StringBuilder, ByVal msg As String)
        sb.AppendLine(String.Format("            RaiseEvent OnWarning(""WARNING: {0}"")", msg))
    End Sub
    Public Sub InsertErrorEvent(ByVal sb As StringBuilder, ByVal msg As String)
        sb.AppendLine(String.Format("            RaiseEvent OnError(""ERROR: {0}"")", msg))
    End Sub

    Private Sub Add_Common_Function_TestMethod(ByVal sb As StringBuilder)

        sb.AppendLine("        Public Function TestMethod(ByRef arrVars As Hashtable, ByRef buffer As Object(), ByVal rowChanged As Boolean) As Object")
        sb.AppendLine("            Return  Now.ToString().SubString(0,3) & Now.ToString().SubString(0,3) 'substr(buffer(0),1,3) + substr(buffer(1),1,3)")
        sb.AppendLine("        End Function")

    End Sub

#End Region

#Region "Common function code generation"

    Private Sub AddFunction_ParameterCommon(ByVal sb As StringBuilder)
        ' The flag keeps __CachedDBConnections and GetCachedDBConnection from being written twice
        ' when both EXECUTESQL and QUERYVALUE are requested, which would give the generated class
        ' duplicate members.
        If Not _parameterCommonAdded Then
            sb.AppendLine("    Private __CachedDBConnections As New Hashtable")
            sb.AppendLine("    Private Function GetCachedDBConnection(cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, sql As String) As IDbConnection")
            ' The cache key is the connection manager ID alone. Each connection manager therefore
            ' opens and keeps one connection for the life of the generated object, whatever
            ' the SQL text.
            sb.AppendLine("        Dim key As String = cm.ID")
            sb.AppendLine("        If __CachedDBConnections.ContainsKey(key)=False Then")
            sb.AppendLine("            Dim dbconn As IDbConnection = ZENMEFEN.TaskFactory.SharedMethods.GetConnectionFromConnectionManager(cm)")
            sb.AppendLine("            __CachedDBConnections.Add(key, dbconn)")
            sb.AppendLine("            Return dbconn")
            sb.AppendLine("        Else")
            sb.AppendLine("            Return __CachedDBConnections(key)")
            sb.AppendLine("        End If")
            sb.AppendLine("    End Function")
            _parameterCommonAdded = True
        End If
    End Sub

    Public Sub AddFunction(ByVal funName As String, ByVal sb As StringBuilder)
        ' The name is normalized once here, so any spelling NormalizeFunName accepts reaches the
        ' right case, for example "Encrypt" lands on "aes_encrypt". Names with no case emit
        ' nothing. Apart from the connection helper nothing guards against repeats, so each
        ' canonical name should be passed once or the generated class gets duplicate members.
        funName = NormalizeFunName(funName).ToLower()
        Select Case funName.ToLower()
            Case "error"
                AddFunction_ERROR(sb)
            Case "lookupdata"
                AddFunction_LOOKUPDATA(sb)
            Case "lookupdatabycolumn"
                AddFunction_LOOKUPDATABYCOLUMN(sb)
            Case "getconnectionprop"
                AddFunction_GetConnectionProp(sb)
            Case "setconnectionprop"
                AddFunction_SetConnectionProp(sb)
            Case "aes_encrypt"
                AddFunction_AES_Encrypt(sb)
            Case "aes_decrypt"
                AddFunction_AES_Decrypt(sb)
            Case "fileappendalltext"
                AddFunction_FileAppendAllText(sb)
            Case "filewritealltext"
                AddFunction_FileWriteAllText(sb)
            Case "logbufferrowtofile"
                AddFunction_LogBufferRowToFile(sb)
            ' Any of the six sequence names writes all six SEQUENCE families together with their
            ' counters and the shared core routine, so only one of these names should be passed
            ' per generated class.
            Case "sequence", "sequence_1", "sequence_2", "sequence_3", "sequence_4", "sequence_5"
                AddFunction_SEQUENCE(sb)
            Case "LOOKUPDATA".ToLower()
                AddFunction_LOOKUPDATA(sb)
            Case "LOOKUPDATABYCOLUMN".ToLower()
                AddFunction_LOOKUPDATABYCOLUMN(sb)
            Case "EXECUTESQL".ToLower()
                AddFunction_ExecuteSQL(sb)
            Case "QUERYVALUE".ToLower()
                AddFunction_QueryValue(sb)
            Case "SAVEREPOVALUE".ToLower()
                AddFunction_SAVEREPOVALUE(sb)
            Case "LOADREPOVALUE".ToLower()
                AddFunction_LOADREPOVALUE(sb)

        End Select
    End Sub


    Private Sub AddFunction_SEQUENCE(ByVal sb As StringBuilder)
        ' Each counter stays Nothing until its first call, which is how the core SEQUENCE tells a
        ' fresh counter from one already in use.
        sb.AppendLine("        Private _max_int64 As Int64=9223372036854775807")
        sb.AppendLine("        Private _ref_sq1 As Object")
        sb.AppendLine("        Private _ref_sq2 As Object")
        sb.AppendLine("        Private _ref_sq3 As Object")
        sb.AppendLine("        Private _ref_sq4 As Object")
        sb.AppendLine("        Private _ref_sq5 As Object")

        ' The unsuffixed SEQUENCE and SEQUENCE_1 both map to _ref_sq1 in AddFunction_SEQUENCE_N,
        ' so they advance one shared counter.
        AddFunction_SEQUENCE_N(sb, "")
        AddFunction_SEQUENCE_N(sb, "_1")
        AddFunction_SEQUENCE_N(sb, "_2")
        AddFunction_SEQUENCE_N(sb, "_3")
        AddFunction_SEQUENCE_N(sb, "_4")
        AddFunction_SEQUENCE_N(sb, "_5")


        ' Seeds the counter with startVal on first use and adds increment before returning, so the
        ' first value is startVal plus increment: with startVal 0, increment 1, maxVal 3 and cycle
        ' True the calls return 1, 2, 3, then 3 plus 1 exceeds 3, the counter resets to 0 and 1
        ' comes back again; with cycle False that fourth call throws instead. startVal is read
        ' only on the first call and on a reset.
        sb.AppendLine("        Private Function SEQUENCE(ByRef refCnt As Object, ByVal startVal As Int64,ByVal increment As Int32,ByVal maxVal As Int64,ByVal cycle As Boolean) As Int64")
        sb.AppendLine("            If refCnt Is Nothing Then")
        sb.AppendLine("                 refCnt=startVal")
        sb.AppendLine("            End If")
        sb.AppendLine("            If refCnt+increment > maxVal Then")
        sb.AppendLine("                 If cycle Then")
        sb.AppendLine("                     refCnt=startVal")
        sb.AppendLine("                 Else")
        sb.AppendLine("                     Throw New Exception(""Sequence counter reached to max limit ["" & maxVal & ""]"")")
        sb.AppendLine("                 End If")
        sb.AppendLine("            End If")
        sb.AppendLine("            refCnt+=increment")
        sb.AppendLine("            Return refCnt")
        sb.AppendLine("        End Function")

    End Sub

    Private Shared Sub AddFunction_SEQUENCE_N(ByVal sb As StringBuilder, ByVal suffix As String)
        ' An empty suffix maps to _ref_sq1, and "_3" is trimmed to "3" to give _ref_sq3; the five
        ' overloads below differ only in which arguments fall back to the defaults 0, 1,
        ' _max_int64 and False.
        Dim funCache As String = "_ref_sq1"
        If Not String.IsNullOrEmpty(suffix) Then
            funCache = "_ref_sq" & suffix.Trim("_"c)
        End If

        sb.AppendLine("        Public Function SEQUENCE" & suffix & "() As Int64")
        sb.AppendLine("            Return SEQUENCE(" & funCache & ",0,1,_max_int64,False)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function SEQUENCE" & suffix & "(ByVal startVal As Int64) As Int64")
        sb.AppendLine("            Return SEQUENCE(" & funCache & ",startVal,1,_max_int64,False)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function SEQUENCE" & suffix & "(ByVal startVal As Int64,ByVal increment As Int32) As Int64")
        sb.AppendLine("            Return SEQUENCE(" & funCache & ",startVal,increment,_max_int64,False)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function SEQUENCE" & suffix & "(ByVal startVal As Int64,ByVal increment As Int32,ByVal maxVal As Int64) As Int64")
        sb.AppendLine("            Return SEQUENCE(" & funCache & ",startVal,increment,maxVal,False)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function SEQUENCE" & suffix & "(ByVal startVal As Int64,ByVal increment As Int32,ByVal maxVal As Int64,ByVal cycle As Boolean) As Int64")
        sb.AppendLine("            Return SEQUENCE(" & funCache & ",startVal,increment,maxVal,cycle)")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_AES_Encrypt(ByVal sb As StringBuilder)
        ' All three wrappers share __algDictAES and forward the same arguments; AES_Encrypt and
        ' AESEncrypt default returnAsByteArray to True, while Encrypt defaults it to False.
        sb.AppendLine("        Public Function AES_Encrypt(ByVal clearText As Object, ByVal password As String, Optional ByVal salt As String = """",Optional ByVal returnAsByteArray As Boolean = True) As Object")
        sb.AppendLine("            Return Internal_AES_Encrypt(__algDictAES,clearText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function AESEncrypt(ByVal clearText As Object, ByVal password As String, Optional ByVal salt As String = """",Optional ByVal returnAsByteArray As Boolean = True) As Object")
        sb.AppendLine("            Return Internal_AES_Encrypt(__algDictAES,clearText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function Encrypt(ByVal clearText As Object, ByVal password As String, Optional ByVal salt As String = """", Optional ByVal returnAsByteArray As Boolean = False) As Object")
        sb.AppendLine("            Return Internal_AES_Encrypt(__algDictAES,clearText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_AES_Decrypt(ByVal sb As StringBuilder)
        ' All three decrypt wrappers default returnAsByteArray to False and share __algDictAES
        ' with the encrypt wrappers.
        sb.AppendLine("        Public Function AESDecrypt(ByVal encrypetedText As Object, ByVal password As String, Optional ByVal salt As String = """", Optional ByVal returnAsByteArray As Boolean = False) As Object")
        sb.AppendLine("            Return Internal_AES_Decrypt(__algDictAES,encrypetedText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function AES_Decrypt(ByVal encrypetedText As Object, ByVal password As String, Optional ByVal salt As String = """", Optional ByVal returnAsByteArray As Boolean = False) As Object")
        sb.AppendLine("            Return Internal_AES_Decrypt(__algDictAES,encrypetedText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
        sb.AppendLine("        Public Function Decrypt(ByVal encrypetedText As Object, ByVal password As String, Optional ByVal salt As String = """", Optional ByVal returnAsByteArray As Boolean = False) As Object")
        sb.AppendLine("            Return Internal_AES_Decrypt(__algDictAES,encrypetedText,password,salt,returnAsByteArray)")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub Add_Common_Function_ROWNUM(ByVal sb As StringBuilder)
        ' ROWNUM only reads __rowCount of the generated class; it is written for every class by
        ' Add_CommonFunctions, not through AddFunction.
        sb.AppendLine("        Public Function ROWNUM() As Int64")
        sb.AppendLine("            Return __rowCount")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_LogBufferRowToFile(ByVal sb As StringBuilder)
        ' The path-only form logs the current row held in __buffer with a comma delimiter and no
        ' quoting; both short forms end in the overload that takes the buffer.
        sb.AppendLine("        Public Function LogBufferRowToFile(ByVal filePath As String) As Object")
        sb.AppendLine("            Return LogBufferRowToFile(__buffer,filepath,"","",False)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function LogBufferRowToFile(ByVal filePath As String, ByVal delimiter As String, Optional ByVal quotedStr As Boolean = False) As Object")
        sb.AppendLine("            Return LogBufferRowToFile(__buffer,filepath,delimiter,quotedStr)")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Public Function LogBufferRowToFile(ByVal buffer As Object, ByVal filePath As String, ByVal delimiter As String, Optional ByVal quotedStr As Boolean = False) As Object")
        sb.AppendLine("            Dim sb As New System.Text.StringBuilder")
        sb.AppendLine("")
        ' Writes only to a file that already exists and returns False otherwise, without creating
        ' it.
        sb.AppendLine("            If Not System.IO.File.Exists(filePath) Then")
        sb.AppendLine("                Return False")
        sb.AppendLine("            End If")
        sb.AppendLine("")
        sb.AppendLine("            Dim i, j As Integer")
        sb.AppendLine("            Dim itm As Object")
        sb.AppendLine("            Dim colCnt As Int32")
        sb.AppendLine("")
        sb.AppendLine("            Dim curStr As String")
        ' In test mode the buffer is an array, so its Length gives the column count; otherwise the
        ' ColumnCount member of the buffer object is used.
        If _testMode Then
            sb.AppendLine("            colCnt = buffer.Length")
        Else
            sb.AppendLine("            colCnt = buffer.ColumnCount")
        End If
        ' For buffer {"a", 5, Nothing} with delimiter "," and quotedStr True the loop builds
        ' "a",5, because strings are wrapped in quotes, Nothing becomes an empty field, and i,
        ' which counts alongside j, leaves the delimiter off the last column.
        sb.AppendLine("            For j = 0 To colCnt - 1")
        sb.AppendLine("                itm = Buffer(j)")
        sb.AppendLine("                If itm Is Nothing Then")
        sb.AppendLine("                    curStr = String.Empty")
        sb.AppendLine("                Else")
        sb.AppendLine("                    curStr = itm.ToString")
        sb.AppendLine("                End If")
        sb.AppendLine("")
        sb.AppendLine("                If quotedStr Then")
        sb.AppendLine("                    If TypeOf itm Is String Then")
        sb.AppendLine("                        curStr = """""" & curStr & """"""")
        sb.AppendLine("                    End If")
        sb.AppendLine("                End If")
        sb.AppendLine("")
        sb.AppendLine("                If i < colCnt - 1 Then")
        sb.AppendLine("                    sb.Append(curStr & delimiter)")
        sb.AppendLine("                Else")
        sb.AppendLine("                    sb.Append(curStr)")
        sb.AppendLine("                End If")
        sb.AppendLine("")
        sb.AppendLine("                i = i + 1")
        sb.AppendLine("            Next")
        ' The line break is added once after all columns, then the whole row is written through
        ' Internal_GetCachedWriter with the same flag value FileAppendAllText passes, so all calls
        ' for one path go through the shared __fileWriters dictionary.
        sb.AppendLine("            sb.AppendLine("""")")
        sb.AppendLine("            Dim outfile As System.IO.StreamWriter = Internal_GetCachedWriter(__fileWriters,filePath,""LogBufferRowToFile"",True)")
        sb.AppendLine("")
        sb.AppendLine("            outfile.Write(sb.ToString())")
        sb.AppendLine("")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_ERROR(ByVal sb As StringBuilder)
        ' The conditional form calls the one-argument Error only when condition is True and
        ' otherwise returns True, so it can sit in an expression without effect.
        sb.AppendLine("        Private Function [Error](ByVal msg As String,condition As Boolean) As Object")
        sb.AppendLine("            If condition Then [Error](msg)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function [Error](ByVal msg As String) As Object")
        ' Outside test mode the emitted body throws a COMException whose message starts with the
        ' skip-row marker and whose error code is 999000; in test mode only Return True is
        ' written.
        If Not _testMode Then
            sb.AppendLine("            Throw New System.Runtime.InteropServices.COMException(""$$--SKIP-ROW--$$"" & msg," & 999000 & ")")
            sb.AppendLine("        Return Nothing")
        End If
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_ExecuteSQL(ByVal sb As StringBuilder)
        ' EXECUTESQL and QUERYVALUE get identical bodies from the shared overload below; only the
        ' emitted function name differs.
        AddFunction_ExecuteSQL(sb, "EXECUTESQL")
    End Sub

    Private Sub AddFunction_QueryValue(ByVal sb As StringBuilder)
        AddFunction_ExecuteSQL(sb, "QUERYVALUE")
    End Sub

    Private Sub AddFunction_ExecuteSQL(ByVal sb As StringBuilder, funName As String)
        ' The cached-connection helper has to be present for the bodies below to compile; the flag
        ' inside keeps the second family from writing it again.
        AddFunction_ParameterCommon(sb)

        ' Five overloads are written, and the shorter ones pass fixed values for the missing
        ' arguments: timeout 0, colIdx Nothing and, in the two-argument form, isStoredproc False.
        ' In test mode every body returns Nothing without touching a connection; otherwise each
        ' one passes Vars of the generated class along.
        sb.AppendLine("        Private Function " & funName & "(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As Object, isStoredproc As Boolean, timeout As Int32, colIdx as Object, ByVal ParamArray parameters As System.Data.IDbDataParameter()) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.ExecuteQueryWithParamsDB(GetCachedDBConnection(conn,sql),isStoredproc,sql,timeout,colIdx,Vars,parameters)")
        End If
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function " & funName & "(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As Object, isStoredproc As Boolean, timeout As Int32, colIdx as Object) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.ExecuteQueryWithParamsDB(GetCachedDBConnection(conn,sql),isStoredproc,sql,timeout,colIdx,Vars)")
        End If
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function " & funName & "(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As Object, isStoredproc As Boolean, timeout As Int32, ByVal ParamArray parameters As System.Data.IDbDataParameter()) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.ExecuteQueryWithParamsDB(GetCachedDBConnection(conn,sql),isStoredproc,sql,timeout,nothing,Vars,parameters)")
        End If
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function " & funName & "(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As Object, isStoredproc As Boolean, ByVal ParamArray parameters As System.Data.IDbDataParameter()) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.ExecuteQueryWithParamsDB(GetCachedDBConnection(conn,sql),isStoredproc,sql,0,Nothing,Vars,parameters)")
        End If
        sb.AppendLine("        End Function")

        sb.AppendLine("        Private Function " & funName & "(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As Object) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.ExecuteQueryWithParamsDB(GetCachedDBConnection(conn,sql),False,sql,0,Nothing,Vars)")
        End If
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_LOADREPOVALUE(ByVal sb As StringBuilder)
        ' Outside test mode the call goes straight to SharedMethods.LoadRepoValue with the key and
        ' default; in test mode Nothing is returned whatever the default is.
        sb.AppendLine("        Private Function LOADREPOVALUE(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal key As Object,Optional defaultValue As Object =  Nothing) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("            Return ZENMEFEN.TaskFactory.SharedMethods.LoadRepoValue(conn,key,defaultValue)")
        End If
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_SAVEREPOVALUE(ByVal sb As StringBuilder)
        ' The ParamArray arrives as one Object array and is passed whole to
        ' SharedMethods.SaveRepoValue; test mode returns Nothing.
        sb.AppendLine("        Private Function SAVEREPOVALUE(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal ParamArray keyvaluePair() As Object) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("             Return ZENMEFEN.TaskFactory.SharedMethods.SaveRepoValue(conn,keyvaluePair)")
        End If
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_LOOKUPDATA(ByVal sb As StringBuilder)
        ' The connection manager's InnerObject is cast to the advanced lookup cache manager, so
        ' passing any other kind of connection fails at the cast; MetaData of the generated class
        ' is assigned to it before every search, and args go to ExecuteSearch unchanged.
        sb.AppendLine("        Private Function LOOKUPDATA(ByVal cacheConn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal ParamArray args() As Object) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("            Dim cacheConnTF As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = CType(cacheConn.InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)")
            sb.AppendLine("             cacheConnTF.ComponentMetadata = MetaData")
            sb.AppendLine("            Return cacheConnTF.ExecuteSearch(args)")
        End If
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_LOOKUPDATABYCOLUMN(ByVal sb As StringBuilder)
        ' Works like LOOKUPDATA, except that columnName selects the result column through
        ' ExecuteSearchByColumn.
        sb.AppendLine("        Private Function LOOKUPDATABYCOLUMN(ByVal cacheConn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal columnName as String, ByVal ParamArray args() As Object) As Object")
        If (_testMode) Then
            sb.AppendLine("            Return Nothing")
        Else
            sb.AppendLine("            Dim cacheConnTF As ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager = CType(cacheConn.InnerObject, ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.AdvancedLookupCacheConnectionManager)")
            sb.AppendLine("            cacheConnTF.ComponentMetadata = MetaData")
            sb.AppendLine("            Return cacheConnTF.ExecuteSearchByColumn(columnName, args)")
        End If
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_GetConnectionProp(ByVal sb As StringBuilder)
        sb.AppendLine("        Private Function GetConnectionProp(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal propName As String) As Object")
        ' A Nothing connection yields Nothing instead of an error; otherwise the named property is
        ' read through the connection's Properties collection.
        sb.AppendLine("            If conn Is Nothing Then Return Nothing")
        sb.AppendLine("            Return conn.Properties(propName).GetValue(conn)")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_SetConnectionProp(ByVal sb As StringBuilder)
        sb.AppendLine("        Private Function SetConnectionProp(ByVal conn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal propName As String, ByVal propVal As Object) As Object")
        ' Returns the value it set, so the call can be used inside an expression; a Nothing
        ' connection skips the set and returns Nothing.
        sb.AppendLine("            If conn Is Nothing Then Return Nothing")
        sb.AppendLine("            conn.Properties(propName).SetValue(conn,propVal)")
        sb.AppendLine("            Return propVal")
        sb.AppendLine("        End Function")
    End Sub

    'uses a cached writer that can be released at the end of process
    Private Sub AddFunction_FileWriteAllText(ByVal sb As StringBuilder)
        sb.AppendLine("        Public Function FileWriteAllText(ByVal path As String, ByVal contents As String, Optional encName As String="""") As Boolean")
        ' An empty path, empty contents or a relative path make it return False without writing;
        ' otherwise the text goes to the writer from Internal_GetCachedWriter, requested with
        ' False as the flag where FileAppendAllText passes True.
        sb.AppendLine("             If String.IsNullOrEmpty(path) OrElse String.IsNullOrEmpty(contents) OrElse Not System.IO.Path.IsPathRooted(path) Then Return False")
        sb.AppendLine("            Dim outfile As System.IO.StreamWriter = Internal_GetCachedWriter(__fileWriters,path,""FileWriteAllText"",False,encName)")
        sb.AppendLine("            outfile.Write(contents)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")
    End Sub

    Private Sub AddFunction_FileAppendAllText(ByVal sb As StringBuilder)
        sb.AppendLine("        Public Function FileAppendAllText(ByVal path As String, ByVal contents As String, Optional encName As String="""") As Boolean")
        ' Unlike FileWriteAllText it checks that the file already exists instead of that the path
        ' is rooted, so it returns False for a file not yet created; empty contents also return
        ' False.
        sb.AppendLine("             If String.IsNullOrEmpty(path) OrElse Not System.IO.File.Exists(path) OrElse String.IsNullOrEmpty(contents) Then Return False")
        sb.AppendLine("            Dim outfile As System.IO.StreamWriter = Internal_GetCachedWriter(__fileWriters,path,""FileAppendAllText"",True,encName)")
        sb.AppendLine("            outfile.Write(contents)")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")
    End Sub

#End Region


End Class
