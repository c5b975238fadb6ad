Imports System.IO
Imports System.Runtime.CompilerServices
Imports Xunit
Imports ZENMEFEN.ExpressionEngine

Public Class ExpressionEngineTests

    Shared Sub New()
        ' Mono's VB code provider runs "vbnc" from PATH; stubs/vbnc hands it on to the SDK's vbc.
        Dim shimDir As String = Path.GetFullPath(Path.Combine(ThisDirectory(), "..", "..", "stubs", "vbnc"))
        Environment.SetEnvironmentVariable("PATH", shimDir & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Private Shared Function ThisDirectory(<CallerFilePath> Optional ByVal file As String = "") As String
        Return Path.GetDirectoryName(file)
    End Function

    Private Shared Function NewConverter() As PowerCenterToSSISConverter
        Dim converter As New PowerCenterToSSISConverter()
        converter.Options.StopOnError = False
        converter.InputPorts = New List(Of ExpressionFieldInfo) From {
            New ExpressionFieldInfo("Price", 10, Enums.SSISDataType.DT_I4, 0, 0, 0, ""),
            New ExpressionFieldInfo("Qty", 11, Enums.SSISDataType.DT_I4, 0, 0, 0, ""),
            New ExpressionFieldInfo("Name", 12, Enums.SSISDataType.DT_WSTR, 50, 0, 0, "")}
        Return converter
    End Function

    ''' <summary>
    ''' The steps the Expression task and the Derived Column transform take: convert, put buffer
    ''' indexes in, compile in test mode, run.
    ''' </summary>
    Private Shared Function Evaluate(ByVal expression As String, ByVal dataType As Enums.SSISDataType, ByVal testValues As Dictionary(Of String, Object)) As Object
        Dim converter = NewConverter()
        Dim fld As New ExpressionFieldInfo("Result", 0, dataType, 100, 0, 0, expression) With {.IsOutput = True}
        converter.ConvertSyntax(New ExpressionParser(), fld, Enums.enumExpressionLanguage.ifPowerCenter, Enums.enumExpressionLanguage.ifSSIS)
        Dim cols As List(Of ExpressionFieldInfo) = Nothing, vars As List(Of ExpressionFieldInfo) = Nothing, conns As List(Of ExpressionFieldInfo) = Nothing
        fld.ExpressionWithBufferIndex = PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(fld.ExpressionWithPlaceholders, cols, vars, conns, True, Enums.enumExpressionLanguage.ifSSIS, True, converter, Nothing, True)
        fld.UsedColumns = cols : fld.UsedVariables = vars : fld.UsedConnections = conns
        For Each c In cols
            c.TestValue = testValues(c.Name)
        Next
        Assert.Empty(converter.Errors)

        Using asm As New AsmGen(New List(Of ExpressionFieldInfo) From {fld}, converter.GetUsedFunctions(), Nothing, True, Enums.enumSQLVersion.SQL2017)
            Dim errors As New ArrayList
            asm.CreateAssembly(True, errors, fld)
            Assert.Empty(errors)
            Dim result = asm.TestExpression(fld, errors, New ArrayList, Nothing)
            Assert.Empty(errors)
            Return result
        End Using
    End Function

    <Fact>
    Public Sub PowerCenterExpressionConvertsToCodeWithBufferIndexes()
        Dim converter = NewConverter()
        Dim fld As New ExpressionFieldInfo("Total", 0, Enums.SSISDataType.DT_I4, 0, 0, 0, "Price * Qty + 1")

        converter.ConvertSyntax(New ExpressionParser(), fld, Enums.enumExpressionLanguage.ifPowerCenter, Enums.enumExpressionLanguage.ifSSIS)
        Dim cols As List(Of ExpressionFieldInfo) = Nothing, vars As List(Of ExpressionFieldInfo) = Nothing, conns As List(Of ExpressionFieldInfo) = Nothing
        Dim code = PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(fld.ExpressionWithPlaceholders, cols, vars, conns, True, Enums.enumExpressionLanguage.ifSSIS, True, converter, Nothing, True)

        Assert.Empty(converter.Errors)
        Assert.Equal("OpPlus(OpMul(<<%Price||#10%>>,<<%Qty||#11%>>),1)", fld.ExpressionWithPlaceholders.Replace(" ", ""))
        Assert.Equal("OpPlus(OpMul(GetData(0),GetData(1)),1)", code.Replace(" ", ""))
        Assert.Equal({"Price", "Qty"}, cols.Select(Function(c) c.Name).ToArray())
    End Sub

    <Fact>
    Public Sub ArithmeticExpressionEvaluates()
        Assert.Equal(43, CInt(Evaluate("Price * Qty + 1", Enums.SSISDataType.DT_I4, New Dictionary(Of String, Object) From {{"Price", 6}, {"Qty", 7}})))
    End Sub

    <Fact>
    Public Sub StringExpressionWithIifEvaluates()
        Dim expr = "IIF(ISNULL(Name), 'n/a', UPPER(Name) || '-' || LENGTH(Name)) -- label"
        Assert.Equal("ABC-3", Evaluate(expr, Enums.SSISDataType.DT_WSTR, New Dictionary(Of String, Object) From {{"Name", "abc"}}))
    End Sub

    <Fact>
    Public Sub BadExpressionIsReported()
        Dim converter = NewConverter()
        Dim fld As New ExpressionFieldInfo("Bad", 0, Enums.SSISDataType.DT_I4, 0, 0, 0, "UPPER(Name")

        Dim result = converter.ConvertSyntax(New ExpressionParser(), fld, Enums.enumExpressionLanguage.PowerCenter, Enums.enumExpressionLanguage.SSIS)

        Assert.Equal(String.Empty, result)
        Assert.StartsWith("Parser failed with 1 error(s). Missing closing parenthesis", CStr(converter.Errors(0)))
    End Sub

    <Fact>
    Public Sub UnknownColumnIsReported()
        Dim converter = NewConverter()
        converter.Options.ValidateIdentifiers = True
        Dim fld As New ExpressionFieldInfo("Bad", 0, Enums.SSISDataType.DT_I4, 0, 0, 0, "Price + Weight")

        converter.ConvertSyntax(New ExpressionParser(), fld, Enums.enumExpressionLanguage.PowerCenter, Enums.enumExpressionLanguage.SSIS)

        Assert.Equal({"Invalid column or identifier [Weight]. Make sure column exists and it is selected in the input columns list."}, converter.Errors.Cast(Of String).ToArray())
    End Sub

    <Fact>
    Public Sub RoundTakesAHalfAwayFromZero()
        Assert.Equal(3.0, CDbl(Evaluate("ROUND(Price / 4)", Enums.SSISDataType.DT_R8, New Dictionary(Of String, Object) From {{"Price", 10}})))
    End Sub

    <Fact>
    Public Sub RoundToHundredsRoundsAnUpperHalfUp()
        Assert.Equal(1300.0, CDbl(Evaluate("ROUND(Price, -2)", Enums.SSISDataType.DT_R8, New Dictionary(Of String, Object) From {{"Price", 1260}})))
    End Sub

    <Fact>
    Public Sub SubstrFromTheEndStopsAtTheLastCharacter()
        Assert.Equal("ef", Evaluate("SUBSTR(Name, -2, 5)", Enums.SSISDataType.DT_WSTR, New Dictionary(Of String, Object) From {{"Name", "abcdef"}}))
    End Sub

    <Fact>
    Public Sub IifWithoutFalsePartGivesZeroForAFloatColumn()
        Dim result = Evaluate("IIF(Price > 100, 1.5)", Enums.SSISDataType.DT_R8, New Dictionary(Of String, Object) From {{"Price", 6}})

        Assert.NotNull(result)
        Assert.Equal(0.0, CDbl(result))
    End Sub

    <Fact>
    Public Sub GreatestWithCaseFlagAndOneValueReturnsTheValue()
        Assert.Equal("abc", Evaluate("GREATEST(TRUE, Name)", Enums.SSISDataType.DT_WSTR, New Dictionary(Of String, Object) From {{"Name", "abc"}}))
    End Sub

    <Fact>
    Public Sub DatePartYGivesTheLastDigitOfTheYear()
        Assert.Equal("6", Evaluate("GET_DATE_PART(TO_DATE('2016-06-15'), 'Y')", Enums.SSISDataType.DT_WSTR, New Dictionary(Of String, Object)))
    End Sub

    <Fact>
    Public Sub VariableSetTwiceInOneExpressionEvaluates()
        Assert.Equal(3, CInt(Evaluate("SETVARIABLE($$Count, 1) + SETVARIABLE($$Count, 2)", Enums.SSISDataType.DT_I4, New Dictionary(Of String, Object))))
    End Sub

    <Fact>
    Public Sub NegativeTestValueOfASignedByteColumnIsKept()
        Dim fld As New ExpressionFieldInfo("Delta", 13, Enums.SSISDataType.DT_I1, 0, 0, 0, "")

        fld.TestValueStr = "-5"

        Assert.Equal(CSByte(-5), fld.GetTestValue())
    End Sub

    <Fact>
    Public Sub AssertOfZeroFailsOnANullResult()
        Dim check As New ExpressionAssert(0, ExpressionAssertAction.Equal) With {.Message = "Total: "}

        Dim ex = Assert.Throws(Of Exception)(Function() check.Assert(Nothing))

        Assert.Equal("Total: Expected [0] but returned [<NULL>]", ex.Message)
    End Sub

    <Fact>
    Public Sub ConnectionTestValueIsKeptWhenTheExpressionIsConvertedAgain()
        Dim converter = NewConverter()
        Dim fld As New ExpressionFieldInfo("Result", 0, Enums.SSISDataType.DT_WSTR, 100, 0, 0, "QUERYVALUE(@@[Src], 'select 1')")
        converter.ConvertSyntax(New ExpressionParser(), fld, Enums.enumExpressionLanguage.ifPowerCenter, Enums.enumExpressionLanguage.ifSSIS)
        Dim cols As List(Of ExpressionFieldInfo) = Nothing, vars As List(Of ExpressionFieldInfo) = Nothing, conns As List(Of ExpressionFieldInfo) = Nothing
        PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(fld.ExpressionWithPlaceholders, cols, vars, conns, True, Enums.enumExpressionLanguage.ifSSIS, True, converter, Nothing, True)
        conns.Single().TestValue = "Data Source=db1"

        PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(fld.ExpressionWithPlaceholders, cols, vars, conns, True, Enums.enumExpressionLanguage.ifSSIS, True, converter, Nothing, True)

        Assert.Equal("Data Source=db1", conns.Single().TestValue)
    End Sub
End Class
