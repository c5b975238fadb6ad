Namespace XMLDestination

  ''' <summary>
  ''' Holds only constant strings and has no instance state.
  ''' </summary>
  Public Class Constants

    ''' <summary>
    ''' Assembly-qualified type name that is resolved by text at run time. The namespace, assembly
    ''' name, version, culture and token must all match the built UI assembly exactly, or the type
    ''' cannot be found.
    ''' </summary>
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "ZENMEFEN.TaskFactory.XmlDestination.UI.XmlDestinationUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

    ''' <summary>
    ''' Must match the manifest resource name of the embedded icon, including the namespace prefix
    ''' and casing.
    ''' </summary>
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.XmlDestination.ico"

    '''Input name
    Public Const PROPERTY_INPUT_NAME As String = "InputName"

    '''variable name where the output file path is stored
    Public Const PROPERTY_OUTPUT_PATH_STORED_IN_VARIABLE As String = "OutputPathStoredInVariable"

    '''output file
    Public Const PROPERTY_OUTPUT_CONNECTION As String = "OutputConnection"

    ''' Name of the root elment
    Public Const PROPERTY_ROOT_DOCUMENT_ELEMENT_NAME As String = "RootElementName"

    ''' Namespace for the root elment
    Public Const PROPERTY_ROOT_DOCUMENT_ELEMENT_NAMESPACE As String = "RootElementNamespace"

    ''' Name of the element of each row
    Public Const PROPERTY_ROW_ELEMENT_NAME As String = "RowElementName"

    ''' Namespace for the element of each row
    Public Const PROPERTY_ROW_ELEMEMT_NAMESPACE As String = "RowElementNamespace"

    'Encoding for the Xml that will be streamed
    Public Const PROPERTY_OUTPUT_ENCODING As String = "OutputEncoding"

    ''' Flag to indicate whether spaces or newlines are used as delimiters between attributes.
    Public Const PROPERTY_OUTPUT_ATTRIBUTE_NEWLINE As String = "OutputAttributeNewline"

    ''' Flag to indicate whether spaces or newlines are used as delimiters between elements.
    Public Const PROPERTY_OUTPUT_ELEMENT_NEWLINE As String = "OutputElementNewline"

    ''' Flag to indicate whether elements are indented by four spaces.
    Public Const PROPERTY_OUTPUT_INDENT_ELEMENTS As String = "IndentElements"

    ''' Flag to indicate whether the XML output generates the XML header (<?xml version="1.0"?>). 
    Public Const PROPERTY_OUTPUT_HEADER As String = "OutputHeader"

    ''' Flag to indicate whether we strip out invalid characters in the Xml
    Public Const PROPERTY_CLEAN_CHARACTERS As String = "CleanCharacters"

    ''' Specifies the column names and type expected in the input
    Public Const PROPERTY_COLUMN_ORDER As String = "ColumnOrder"

    ''' COLUMN PROPERTIES 
    ''' Xml name 	        (XmlName)	Name of the element/attribute 
    ''' Include in output (IncludeInOutput)	Flag to indicate whether column is included in the output
    ''' Style (Style) 	   Flag to indicate whether to output the column as an element or an attribute
    '''  Null Option (Null action) 	+ operator enum values if any
    Public Const COLUMN_PROPERTY_XMLNAME As String = "XmlName"
    ''' <summary>
    ''' Each of these strings is a key under which a value is stored. Renaming a key means values
    ''' saved under the old name are no longer found.
    ''' </summary>
    Public Const COLUMN_PROPERTY_INCLUDE As String = "IncludeInOutput"
    Public Const COLUMN_PROPERTY_STYLE As String = "Style"
    Public Const COLUMN_PROPERTY_NULL_OPTION As String = "NullOption"
    Public Const COLUMN_PROPERTY_NULL_REPLACEMENT_VALUE As String = "NullReplacementValue"
    Public Const COLUMN_PROPERTY_OUTPUT_ORDER As String = "OutputOrder" 'task factory specific

    ''XMLNodeTyp names
    Public Const DocumentElementNameProperty As String = "DocumentElementName"
    Public Const DocumentElementNamespaceProperty As String = "DocumentElementNamespace"
    Public Const ElementNameProperty As String = "ElementName"
    Public Const ElementNamespaceProperty As String = "ElementNamespace"

    Public Const CMName As String = "ConnectionManager"
    ''' <summary>
    ''' Exact display text, including the space and casing. Anything that compares a Style value
    ''' against it needs the same spelling.
    ''' </summary>
    Public Const ElementStyle As String = "Child Element"

  End Class
End Namespace
