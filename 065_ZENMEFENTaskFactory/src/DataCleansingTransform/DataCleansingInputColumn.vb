' Holds the configuration of one column in the cleansing transform: its lineage ID, its buffer
' positions, the chosen cleansing action, how output is written, the action's parameters and a
' TransformationCache. Parameters round-trip through XML. ConvertParametersToXml writes a
' <ParameterList> of <Parameter> elements, and LoadParametersFromXml rebuilds ActionParameters
' from that same shape. Both constructors start the column with NoAction and ReplaceColumn.
Imports System.Collections.Generic
Imports NetCase

Namespace DataCleansingTransform
	Public Class DataCleansingInputColumn
		Inherits ColumnBase

#Region " Module Level Variables "

		Private mLineageID As Int32
		Private mBufferColumnIndex As Int32
		Private mOutputBufferColumnIndex As Int32
		Private mAction As Enums.DataCleansingActionEnum
		Private mOutputAction As Enums.OutputActionEnum
		Private mActionParameters As List(Of DataCleansingActionParameter)

		Public IsValueCached As Boolean 'If true then Input value is same as output value. If false then output is calculated seperatly.
		Public ExpectedInputDataType As String
		Public ExpectedOutputDataType As String
		Public Cache As TransformationCache

#End Region

#Region " Constructors "

		''' <summary>
		''' The parameterless constructor leaves LineageID and BufferColumnIndex at 0 and
		''' ActionParameters at Nothing until they are set.
		''' </summary>
		Public Sub New()
			mOutputBufferColumnIndex = 0
			mAction = Enums.DataCleansingActionEnum.NoAction
			mOutputAction = Enums.OutputActionEnum.ReplaceColumn
		End Sub

		Public Sub New(ByVal pName As String, ByVal pDataType As Enums.DataTypeEnum, ByVal pLength As Integer, ByVal pCodePage As Integer, _
					   ByVal pScale As Integer, ByVal pPrecision As Integer)
			MyBase.New(pName, pDataType, pLength, pCodePage, pScale, pPrecision)
			mOutputBufferColumnIndex = 0
			mAction = Enums.DataCleansingActionEnum.NoAction
			mOutputAction = Enums.OutputActionEnum.ReplaceColumn
		End Sub

#End Region

#Region " Methods "

		''' <summary>
		''' Null or empty XML leaves ActionParameters untouched. Otherwise the list is created or
		''' cleared, then refilled with one entry per /ParameterList/Parameter element, in document
		''' order.
		''' </summary>
		Public Sub LoadParametersFromXml(ByVal xml As String)
			If Not String.IsNullOrEmpty(xml) Then
				Dim xmlDoc As New Xml.XmlDocument
				' With no resolver, external resources referenced by the XML are not fetched while
				' loading.
				xmlDoc.XmlResolver = Nothing
				xmlDoc.LoadXml(xml)

				Dim parameterNodes As Xml.XmlNodeList = xmlDoc.SelectNodes("/ParameterList/Parameter")

				If ActionParameters Is Nothing Then
					ActionParameters = New List(Of DataCleansingActionParameter)()
				Else
					ActionParameters.Clear()
				End If

				' These locals are declared outside the loop and never reset. A Parameter element
				' missing a child such as Description therefore takes the previous element's
				' value. pType starts at the enum's zero value and pAllowBlank at False.
				Dim pName As String = ""
				Dim pDescription As String = ""
				Dim pType As Enums.ParameterTypeEnum
				Dim pAllowBlank As Boolean
				Dim pDataType As String = ""
				Dim pValue As String = ""
				Dim pDisplayName As String = ""
				Dim pLookupValues As String = ""
				Dim pLookupDel As String = ""
				Dim pIsLookupReadonly As Boolean = False
				Dim pAllowedBindingTypes As String = ""

				'Populate parameters object with XML data
				For Each node As Xml.XmlNode In parameterNodes
					For Each childNode As Xml.XmlNode In node.ChildNodes
						' Each child is parsed in its own Try. A bad value, such as "yes" for
						' AllowBlank, which Convert.ToBoolean rejects, shows a message box and
						' keeps that variable's prior value, and the remaining children are still
						' read.
						Try
							' Child elements with any other name are ignored.
							Select Case childNode.Name
								Case "Name"
									pName = childNode.InnerText
								Case "BindingType"
									' Enum.Parse accepts a member name or its number as text; an
									' unknown name throws and is caught below.
									pType = CType([Enum].Parse(GetType(Enums.ParameterTypeEnum), childNode.InnerText), Enums.ParameterTypeEnum)
								Case "Description"
									pDescription = childNode.InnerText
								Case "AllowBlank"
									pAllowBlank = Convert.ToBoolean(childNode.InnerText)
								Case "DataType"
									pDataType = childNode.InnerText
								Case "Value"
									pValue = childNode.InnerText
								Case "DisplayName"
									pDisplayName = childNode.InnerText
								Case "LookupValues"
									pLookupValues = childNode.InnerText
								Case "LookupDel"
									pLookupDel = childNode.InnerText
								Case "IsLookupReadOnly"
									pIsLookupReadonly = Convert.ToBoolean(childNode.InnerText)
								Case "AllowedBindingTypes"
									pAllowedBindingTypes = childNode.InnerText
							End Select
						Catch ex As Exception
							MsgBox("LoadParameterXML: " & ex.Message, MsgBoxStyle.Critical)
						End Try
					Next

					' Value is stored as the element's text, a String, whatever DataType says.
					' BufferColumnIndex and IsValueCached are not read from the XML, so they keep
					' their defaults of 0 and True.
					Dim param As New DataCleansingActionParameter(pType, pName, pDataType, pValue, pAllowBlank)
					param.Description = pDescription
					param.DisplayName = pDisplayName
					param.LookupValues = pLookupValues
					param.LookupDel = pLookupDel
					param.IsLookupReadOnly = pIsLookupReadonly
					param.AllowedBindingTypes = pAllowedBindingTypes
					ActionParameters.Add(param)
				Next
			End If
		End Sub

		''' <summary>
		''' Returns "" when ActionParameters is Nothing or empty. Otherwise it concatenates one
		''' &lt;Parameter&gt; element per entry inside &lt;ParameterList&gt;.
		''' </summary>
		Public Function ConvertParametersToXml() As String
			If Not ActionParameters Is Nothing AndAlso ActionParameters.Count > 0 Then
				Dim xml As String = ""

				For Each param As DataCleansingActionParameter In ActionParameters
					' Every field except Description goes through EscapeText; Description is
					' wrapped in CDATA, so characters like < and & stay literal. BindingType is
					' written as its enum member name, which Enum.Parse reads back, and the
					' Booleans are written as True or False. BufferColumnIndex and IsValueCached
					' are not written.
					xml &= String.Format("<Parameter><Name>{0}</Name><BindingType>{1}</BindingType><Value>{2}</Value><Description><![CDATA[{3}]]></Description><DataType>{4}</DataType><AllowBlank>{5}</AllowBlank><LookupValues>{6}</LookupValues><LookupDel>{7}</LookupDel><IsLookupReadOnly>{8}</IsLookupReadOnly><DisplayName>{9}</DisplayName><AllowedBindingTypes>{10}</AllowedBindingTypes></Parameter>", EscapeText(param.Name), param.BindingType, EscapeText(param.Value), param.Description, EscapeText(param.DataType), param.AllowBlank, EscapeText(param.LookupValues), EscapeText(param.LookupDel), param.IsLookupReadOnly, EscapeText(param.DisplayName), EscapeText(param.AllowedBindingTypes))
				Next

				If String.IsNullOrEmpty(xml) Then
					Return ""
				Else
					Return "<ParameterList>" & xml & "</ParameterList>"
				End If
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Convert.ToString turns Nothing into "", then &lt;, &gt;, &amp;, double quote and
		''' apostrophe are replaced with XML entities, so "a&lt;b" becomes "a&amp;lt;b".
		''' </summary>
		Private Shared Function EscapeText(ByVal value As Object) As String
			Return System.Security.SecurityElement.Escape(Convert.ToString(value))
		End Function

#End Region

#Region " Properties "

		Public Property LineageID() As Int32
			Get
				Return mLineageID
			End Get
			Set(ByVal pLineageID As Int32)
				mLineageID = pLineageID
			End Set
		End Property

		Public Property BufferColumnIndex() As Int32
			Get
				Return mBufferColumnIndex
			End Get
			Set(ByVal pBufferColumnIndex As Int32)
				mBufferColumnIndex = pBufferColumnIndex
			End Set
		End Property

		Public Property OutputBufferColumnIndex() As Int32
			Get
				Return mOutputBufferColumnIndex
			End Get
			Set(ByVal pOutputBufferColumnIndex As Int32)
				mOutputBufferColumnIndex = pOutputBufferColumnIndex
			End Set
		End Property

		Public Property Action() As Enums.DataCleansingActionEnum
			Get
				Return mAction
			End Get
			Set(ByVal pAction As Enums.DataCleansingActionEnum)
				mAction = pAction
			End Set
		End Property

		Public Property OutputAction() As Enums.OutputActionEnum
			Get
				Return mOutputAction
			End Get
			Set(ByVal pOutputAction As Enums.OutputActionEnum)
				mOutputAction = pOutputAction
			End Set
		End Property

		Public Property ActionParameters() As List(Of DataCleansingActionParameter)
			Get
				Return mActionParameters
			End Get
			Set(ByVal pActionParameters As List(Of DataCleansingActionParameter))
				mActionParameters = pActionParameters
			End Set
		End Property

#End Region

	End Class
End Namespace
