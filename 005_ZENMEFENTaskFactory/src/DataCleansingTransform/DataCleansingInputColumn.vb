' Represents one input column of the cleansing transform, adding to ColumnBase a lineage ID, input
' and output buffer indexes, the chosen cleansing and output actions, and the action's parameter
' list. The parameters persist as an XML string. ConvertParametersToXml writes a ParameterList
' with one Parameter element per entry, and LoadParametersFromXml rebuilds the list from that
' text, replacing its contents in place.
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Xml
Namespace DataCleansingTransform
    Public Class DataCleansingInputColumn
        Inherits ColumnBase

        Public IsValueCached As Boolean
        Public ExpectedInputDataType As String
        Public ExpectedOutputDataType As String


        ' Properties specific to this class; not present in the base class.
        Private _LineageID As Integer
        Private _BufferColumnIndex As Integer

        ' Retains the index in the process output buffer.
        Private _OutputBufferColumnIndex As Integer = 0


        ''' <summary>
        ''' Defaults are NoAction and ReplaceColumn until assigned.
        ''' </summary>
        Private _Action As Enums.DataCleansingActionEnum = Enums.DataCleansingActionEnum.NoAction
        Private _OutputAction As Enums.OutputActionEnum = Enums.OutputActionEnum.ReplaceColumn
        ''' <summary>
        ''' Nothing until assigned or filled by LoadParametersFromXml; ConvertParametersToXml treats
        ''' Nothing as no parameters.
        ''' </summary>
        Private _ActionParameters As List(Of DataCleansingActionParameter)

        Public Cache As TransformationCache

        ''' <summary>
        ''' A null or empty string returns at once and leaves the current list unchanged. Malformed
        ''' XML makes LoadXml throw before the list is cleared, so the old parameters also survive
        ''' that failure.
        ''' </summary>
        Public Sub LoadParametersFromXml(xml As String)
            If (String.IsNullOrEmpty(xml)) Then
                Exit Sub
            End If


            Dim o As XmlDocument = New XmlDocument
            ' With no resolver, external resources that the document references, such as DTDs or
            ' entities, are not fetched.
            o.XmlResolver = Nothing
            o.LoadXml(xml)

            ' Only Parameter elements directly under a root ParameterList match, so any other root
            ' yields no nodes and an empty list.
            Dim pList As XmlNodeList = o.SelectNodes("/ParameterList/Parameter")

            ' An existing list is cleared rather than replaced, so other holders of the same list
            ' instance see the new contents.
            If Me.ActionParameters Is Nothing Then
                Me.ActionParameters = New List(Of DataCleansingActionParameter)
            Else
                Me.ActionParameters.Clear()
            End If

            Dim nP As XmlNode
            Dim nC As XmlNode
            ' These locals are declared once outside the loop and never reset. A Parameter that
            ' lacks a child element therefore takes that value from the previous Parameter. The
            ' first one falls back to these initial values, and for bindingT to the enum's zero
            ' value.
            Dim ParamName As String = ""
            Dim Description As String = ""
            Dim dataType As String = ""
            Dim bindingT As Enums.ParameterTypeEnum
            Dim val As String = ""
            Dim displayName As String = ""
            Dim lookupValues As String = ""
            Dim lookupdel As String = ""
            Dim lookupreadOnly As Boolean = False
            Dim allowBlank As Boolean = False
            Dim allowedBindingTypes As String = ""
            For Each nP In pList

                For Each nC In nP.ChildNodes
                    ' Each child is parsed separately: an unknown BindingType name or a
                    ' non-boolean flag shows a message box, keeps the earlier value and moves on.
                    ' Unrecognized element names are ignored.
                    Try
                        Select Case nC.Name
                            Case "Name"
                                ParamName = nC.InnerText
                            Case "BindingType"
                                bindingT = CType([Enum].Parse(GetType(Enums.ParameterTypeEnum), nC.InnerText), Enums.ParameterTypeEnum)
                            Case "Description"
                                Description = nC.InnerText
                            Case "AllowBlank"
                                allowBlank = Convert.ToBoolean(nC.InnerText)
                            Case "DataType"
                                dataType = nC.InnerText
                            Case "Value"
                                val = nC.InnerText
                            Case "DisplayName"
                                displayName = nC.InnerText
                            Case "LookupValues"
                                lookupValues = nC.InnerText
                            Case "LookupDel"
                                lookupdel = nC.InnerText
                            Case "IsLookupReadOnly"
                                lookupreadOnly = Convert.ToBoolean(nC.InnerText)
                            Case "AllowedBindingTypes"
                                allowedBindingTypes = nC.InnerText


                        End Select

                    Catch ex As Exception
                        MsgBox("LoadParameterXML: " & ex.Message, MsgBoxStyle.Critical)
                    End Try


                Next
                ' Value is stored as the element's text string whatever type it had before saving.
                ' BufferColumnIndex and IsValueCached are not in the XML, so loaded parameters get
                ' 0 and True.
                Dim p As New DataCleansingActionParameter(bindingT, ParamName, dataType, val, allowBlank)
                p.Description = Description
                p.DisplayName = displayName
                p.LookupValues = lookupValues
                p.LookupDel = lookupdel
                p.IsLookupReadOnly = lookupreadOnly
                p.AllowedBindingTypes = allowedBindingTypes
                Me.ActionParameters.Add(p)

            Next


        End Sub
        ''' <summary>
        ''' Returns "" for Nothing or an empty list, so an empty string means no parameters on both
        ''' save and load. Enum and Boolean values are written as their ToString names, such as
        ''' True, which Enum.Parse and Convert.ToBoolean read back; element order does not matter to
        ''' the loader.
        ''' </summary>
        Public Function ConvertParametersToXml() As String

            If Me.ActionParameters Is Nothing OrElse Me.ActionParameters.Count <= 0 Then
                Return ""
            End If

            Dim pList As String = ""

            For Each p In Me.ActionParameters
                ' Only Value and Description are wrapped in CDATA. The other text fields are
                ' XML-escaped, so markup characters such as < or & are kept. Value and
                ' Description must not contain "]]>".
                pList &= String.Format("<Parameter><Name>{0}</Name><BindingType>{1}</BindingType><Value><![CDATA[{2}]]></Value><Description><![CDATA[{3}]]></Description><DataType>{4}</DataType><AllowBlank>{5}</AllowBlank><LookupValues>{6}</LookupValues><LookupDel>{7}</LookupDel><IsLookupReadOnly>{8}</IsLookupReadOnly><DisplayName>{9}</DisplayName><AllowedBindingTypes>{10}</AllowedBindingTypes></Parameter>", EscapeText(p.Name), p.BindingType, p.Value, p.Description, EscapeText(p.DataType), p.AllowBlank, EscapeText(p.LookupValues), EscapeText(p.LookupDel), p.IsLookupReadOnly, EscapeText(p.DisplayName), EscapeText(p.AllowedBindingTypes))
            Next
            If String.IsNullOrEmpty(pList) Then
                Return ""
            Else
                Return "<ParameterList>" & pList & "</ParameterList>"
            End If

        End Function

        ''' <summary>
        ''' Convert.ToString turns Nothing into an empty string before Escape replaces &lt;, &gt;,
        ''' &amp;, quotes and apostrophes with entities.
        ''' </summary>
        Private Shared Function EscapeText(ByVal value As Object) As String
            Return System.Security.SecurityElement.Escape(Convert.ToString(value))
        End Function

        '' Constructors.
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Passes the column's metadata to ColumnBase; the lineage ID, buffer indexes, actions and
        ''' parameters keep their defaults.
        ''' </summary>
        Public Sub New(ByVal pName As String, ByVal pDataType As Enums.DataTypeEnum, ByVal pLength As Integer, ByVal pCodePage As Integer, ByVal pScale As Integer, ByVal pPrecision As Integer)
            MyBase.New(pName, pDataType, pLength, pCodePage, pScale, pPrecision)
        End Sub
        Public Property LineageID() As Integer
            Get
                Return _LineageID
            End Get
            Set(value As Integer)
                _LineageID = value
            End Set
        End Property

        Public Property BufferColumnIndex() As Integer
            Get
                Return _BufferColumnIndex
            End Get
            Set(value As Integer)
                _BufferColumnIndex = value
            End Set
        End Property

        Public Property OutputBufferColumnIndex() As Integer
            Get
                Return _OutputBufferColumnIndex
            End Get
            Set(value As Integer)
                _OutputBufferColumnIndex = value
            End Set
        End Property

        Public Property Action As Enums.DataCleansingActionEnum
            Get
                Return _Action
            End Get
            Set(value As Enums.DataCleansingActionEnum)
                _Action = value
            End Set
        End Property
        Public Property OutputAction As Enums.OutputActionEnum
            Get
                Return _OutputAction
            End Get
            Set(value As Enums.OutputActionEnum)
                _OutputAction = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the given list itself, which LoadParametersFromXml later clears and
        ''' refills in place.
        ''' </summary>
        Public Property ActionParameters As List(Of DataCleansingActionParameter)
            Get
                Return _ActionParameters
            End Get
            Set(value As List(Of DataCleansingActionParameter))
                _ActionParameters = value
            End Set
        End Property



    End Class

End Namespace
