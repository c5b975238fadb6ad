Imports ZENMEFEN.TaskFactory
Imports DTS = Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Wraps the package that receives connections copied from another package.
''' </summary>
Class ApplicationHelper
    Private ReadOnly m_package As Package
    Private ReadOnly m_extendedPackage As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSPackage100

    Public Sub New(ByVal sourcePackage As Package)
        m_package = sourcePackage
        ' The extended interface is needed only to read PackageFormatVersion.
        m_extendedPackage = DtsConvert.GetExtendedInterface(sourcePackage)
    End Sub

    Public ReadOnly Property TargetServerVersion() As ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion
        Get
            ' Format 6 and above counts as 2012, format 3 as 2008, and anything else as 2005. For
            ' example, format 8 gives 2012. AddConnection compares the result against 2012.
            If m_extendedPackage.PackageFormatVersion >= 6 Then
                Return 2012
            ElseIf m_extendedPackage.PackageFormatVersion = 3 Then
                Return 2008
            Else
                Return 2005
            End If
        End Get
    End Property

    ''' <summary>
    ''' Copies a connection manager by saving it to XML, adding a manager of the same creation name
    ''' to this package, and loading the XML into it. Returns Nothing when no creation name is
    ''' found.
    ''' </summary>
    Public Function AddConnection(ByVal sourceConnectionMgr As ConnectionManager) As ConnectionManager
        Dim connectionDoc As New Xml.XmlDocument
        Dim namespaceMgr As New Xml.XmlNamespaceManager(connectionDoc.NameTable)
        ' The DTS prefix must map to the namespace used in the saved XML, or the XPath below
        ' matches nothing.
        namespaceMgr.AddNamespace("DTS", "www.microsoft.com/SqlServer/Dts")

        Dim newConnectionMgr As DTS.ConnectionManager = Nothing
        Try
            sourceConnectionMgr.SaveToXML(connectionDoc, Nothing, Nothing)

            Dim connectionNodePath As String
            ' The 2012 format keeps CreationName as an attribute; older formats keep it in a
            ' Property element.
            If TargetServerVersion = 2012 Then
                connectionNodePath = "/DTS:ConnectionManager/@DTS:CreationName"
            Else
                connectionNodePath = "/DTS:ConnectionManager/DTS:Property[@DTS:Name=" & ControlChars.Quote & "CreationName" & ControlChars.Quote & "]"
            End If
            Dim creationNode As Xml.XmlNode = connectionDoc.SelectSingleNode(connectionNodePath, namespaceMgr)

            If creationNode IsNot Nothing Then
                Dim creationName As String = creationNode.InnerText

                ' Checked before Add, so a name clash leaves the package unchanged.
                If m_package.Connections.Contains(sourceConnectionMgr.Name) Then
                    Throw New ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Connection {0} exists in the dynamicFlow package and executing package. Change the name of one of the connection managers.", sourceConnectionMgr.Name), "sourceConnectionMgr")
                End If

                newConnectionMgr = m_package.Connections.Add(creationName)
                newConnectionMgr.LoadFromXML(connectionDoc, Nothing)
            End If
        Catch ex As Exception
            'Clean up if an error occurs
            If newConnectionMgr IsNot Nothing Then
                ' The half-configured manager is removed before rethrowing, so a failed copy adds
                ' nothing.
                m_package.Connections.Remove(newConnectionMgr)
            End If

            Throw
        End Try

        Return newConnectionMgr
    End Function

    ''' <summary>
    ''' Creates a variable in the specified variable collection, or throws an exception if the variable exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="variableCollection">The collection to which to add the variable.</param>
    ''' <param name="variableName">The name of the variable. The name must be unique in the collection.</param>
    ''' <param name="variableNamespace">The namespace of the variable.</param>
    ''' <param name="dataType">The data type of the variable.</param>
    ''' <param name="value">The value to assign to the variable.</param>
    ''' <param name="description">The description of the variable.</param>
    ''' <param name="expression">An expression to assign to the variable, or a null reference.</param>
    ''' <returns>The variable added to the collection.</returns>
    ''' <remarks>If an expression is specified, the EvaluateAsExpression property of the variable will be set to true;
    ''' otherwise, the variable will not be configured to use the expression.</remarks>
    Public Shared Function AddVariable(ByVal variableCollection As Variables, _
                                       ByVal variableName As String, _
                                       ByVal variableNamespace As String, _
                                       ByVal dataType As TypeCode, _
                                       ByVal value As Object, _
                                       ByVal description As String, _
                                       ByVal expression As String, _
                                       ByVal container As System.ComponentModel.ISite _
                                       ) As Variable
        Select Case dataType
            Case TypeCode.Object
                ' Convert.ChangeType passes Nothing through for Object, so object variables start
                ' empty.
                value = Nothing ' Blank out value for special object types.
        End Select

        Dim newVariable As Variable
        Select Case dataType
            Case TypeCode.Object, TypeCode.Empty, TypeCode.DBNull, TypeCode.Boolean, TypeCode.Char, TypeCode.[SByte], TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, _
                 TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.[Single], TypeCode.[Double], TypeCode.[Decimal], TypeCode.DateTime, TypeCode.String
                ' ChangeType throws when value cannot be converted to dataType.
                newVariable = variableCollection.Add(variableName, False, variableNamespace, Convert.ChangeType(value, dataType))
            Case Else
                ' Any TypeCode outside the list above is rejected before anything is added.
                Throw New ArgumentOutOfRangeException("dataType")
        End Select

        newVariable.Description = description

        ' An empty expression leaves the variable as a plain value.
        If Not String.IsNullOrEmpty(expression) Then
            newVariable.EvaluateAsExpression = True
            newVariable.Expression = expression
        End If

        ' Registers the variable with the site's container; a Nothing site skips this.
        If container IsNot Nothing Then
            container.Container.Add(newVariable, Nothing)
        End If
        Return newVariable
    End Function
End Class
