' Copies connection managers into a wrapped SSIS package and adds variables to a variable
' collection. The constructor keeps both the managed package and its extended IDTSPackage100
' interface. SsisVersion reads the format version from that interface, and CopyConnectionManager
' uses the version to pick the XML path that holds a connection's creation name. AddSsisVariable
' is shared and needs no package.
Imports System.Xml
Imports System.ComponentModel
Imports System.Globalization

Imports Microsoft.SqlServer.Dts.Runtime

Friend Class ControlFlowBuilder
    Private ReadOnly _package As Microsoft.SqlServer.Dts.Runtime.Package
    Private ReadOnly _package100 As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSPackage100

    Public Sub New(ByVal package As Microsoft.SqlServer.Dts.Runtime.Package)
        _package = package
        _package100 = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetExtendedInterface(package)
    End Sub


    ''' <summary>
    ''' Maps the package format version to a release: 6 or higher gives SQL_2012, exactly 3 gives
    ''' SQL_2008, and anything else, including 4 or 5, falls back to SQL_2005.
    ''' </summary>
    Public ReadOnly Property SsisVersion() As ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion
        Get
            If _package100.PackageFormatVersion >= 6 Then
                Return ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion.SQL_2012
            ElseIf _package100.PackageFormatVersion = 3 Then
                Return ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion.SQL_2008
            Else
                Return ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion.SQL_2005
            End If
        End Get
    End Property

    ''' <summary>
    ''' Serializes the source manager to XML, reads its creation name, adds a manager of that type
    ''' to this package and loads the same XML into it. Returns Nothing when the creation name node
    ''' is absent. A name already present in the target throws before anything is added.
    ''' </summary>
    Public Function CopyConnectionManager(ByVal sourceConnectionMgr As ConnectionManager) As ConnectionManager
        Dim doc As New XmlDocument()
        Dim xmlnsmgr As New XmlNamespaceManager(doc.NameTable)
        xmlnsmgr.AddNamespace("DTS", "www.microsoft.com/SqlServer/Dts")

        Dim mgr As ConnectionManager = Nothing
        Try
            sourceConnectionMgr.SaveToXML(doc, Nothing, Nothing)
            ' The SQL_2012 format stores CreationName as an attribute of the ConnectionManager
            ' element, while older formats store it as a DTS:Property child, so the XPath must
            ' match the version.
            Dim nodes As String = If((SsisVersion = ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion.SQL_2012), _
                "/DTS:ConnectionManager/@DTS:CreationName", _
                "/DTS:ConnectionManager/DTS:Property[@DTS:Name=" & ControlChars.Quote & "CreationName" & ControlChars.Quote & "]")
            Dim node As XmlNode = doc.SelectSingleNode(nodes, xmlnsmgr)
            If node IsNot Nothing Then
                Dim type As String = node.InnerText
                If _package.Connections.Contains(sourceConnectionMgr.Name) Then
                    Throw New ArgumentException(String.Format(CultureInfo.CurrentCulture, "Connection {0} exists in the dynamicFlow package and executing package. " & _
                        "Change the name of one of the connection managers.", sourceConnectionMgr.Name), "sourceConnectionMgr")

                End If
                mgr = _package.Connections.Add(type)
                mgr.LoadFromXML(doc, Nothing)
            End If
        Catch ex As Exception
            ' Removes the half-built manager if LoadFromXML failed, so the package is not left
            ' holding an unconfigured connection, then rethrows the original exception.
            If mgr IsNot Nothing Then
                _package.Connections.Remove(mgr)
            End If
            Throw
        End Try
        Return mgr
    End Function

    ''' <summary>
    ''' Adds a writable variable whose value is first converted to dataType. Object forces the value
    ''' to Nothing, the listed codes keep it, and any other code throws. A non-empty expression
    ''' makes the variable evaluate it, and a given site registers the variable with its container.
    ''' </summary>
    Public Shared Function AddSsisVariable(ByVal variables As Variables, ByVal name As String, ByVal [nameSpace] As String, ByVal dataType As TypeCode, ByVal value As Object, ByVal description As String, ByVal expression As String, ByVal site As ISite) As Variable
        Select Case dataType
            Case TypeCode.Object
                value = Nothing

            Case TypeCode.Empty, TypeCode.DBNull, TypeCode.Boolean, TypeCode.Char, TypeCode.SByte, TypeCode.Byte, _
                 TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, _
                 TypeCode.Single, TypeCode.Double, TypeCode.[Decimal], TypeCode.DateTime, TypeCode.[String]

            Case Else
                Throw New ArgumentOutOfRangeException("dataType")

        End Select

        Dim ssisVariable As Variable = variables.Add(name, False, [nameSpace], Convert.ChangeType(value, dataType))
        ssisVariable.Description = description

        If Not String.IsNullOrEmpty(expression) Then
            ssisVariable.EvaluateAsExpression = True
            ssisVariable.Expression = expression
        End If

        If site IsNot Nothing Then
            site.Container.Add(ssisVariable, Nothing)
        End If

        Return ssisVariable
    End Function

End Class
