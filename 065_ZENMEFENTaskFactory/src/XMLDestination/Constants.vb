' Fixed strings for an XML destination component: the assembly-qualified name of its UI type, an
' icon resource name, and property names at component level and per column. Any code that reads or
' writes a property through one of these names depends on the exact text, so changing a value
' changes which property is found.
Namespace XMLDestination
Public Class Constants

    ''' <summary>
    ''' Full assembly-qualified type name; the version, culture and public key token must match the
    ''' built UI assembly for the runtime to resolve it.
    ''' </summary>
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = _
        "ZENMEFEN.TaskFactory.XmlDestination.UI.XmlDestinationUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.XmlDestination.ico"

    Public Const PROPERTY_INPUT_NAME As String = "InputName"

    Public Const PROPERTY_OUTPUT_PATH_STORED_IN_VARIABLE As String = "OutputPathStoredInVariable"

    Public Const PROPERTY_OUTPUT_CONNECTION As String = "OutputConnection"

    Public Const PROPERTY_ROOT_DOCUMENT_ELEMENT_NAME As String = "RootElementName"

    Public Const PROPERTY_ROOT_DOCUMENT_ELEMENT_NAMESPACE As String = "RootElementNamespace"

    Public Const PROPERTY_ROW_ELEMENT_NAME As String = "RowElementName"

    Public Const PROPERTY_ROW_ELEMEMT_NAMESPACE As String = "RowElementNamespace"

    Public Const PROPERTY_OUTPUT_ENCODING As String = "OutputEncoding"

    Public Const PROPERTY_OUTPUT_ATTRIBUTE_NEWLINE As String = "OutputAttributeNewline"

    Public Const PROPERTY_OUTPUT_ELEMENT_NEWLINE As String = "OutputElementNewline"

    Public Const PROPERTY_OUTPUT_INDENT_ELEMENTS As String = "IndentElements"

    Public Const PROPERTY_OUTPUT_HEADER As String = "OutputHeader"

    Public Const PROPERTY_CLEAN_CHARACTERS As String = "CleanCharacters"

    Public Const PROPERTY_COLUMN_ORDER As String = "ColumnOrder"

    ''' <summary>
    ''' Names from here to OutputOrder describe per-column settings, separate from the
    ''' component-level names above.
    ''' </summary>
    Public Const COLUMN_PROPERTY_XMLNAME As String = "XmlName"

    Public Const COLUMN_PROPERTY_INCLUDE As String = "IncludeInOutput"

    Public Const COLUMN_PROPERTY_STYLE As String = "Style"

    Public Const COLUMN_PROPERTY_NULL_OPTION As String = "NullOption"

    Public Const COLUMN_PROPERTY_NULL_REPLACEMENT_VALUE As String = "NullReplacementValue"

    Public Const COLUMN_PROPERTY_OUTPUT_ORDER As String = "OutputOrder"

    ''' <summary>
    ''' A second set of element name and namespace property names, distinct in text from the
    ''' RootElement and RowElement names above.
    ''' </summary>
    Public Const DocumentElementNameProperty As String = "DocumentElementName"

    Public Const DocumentElementNamespaceProperty As String = "DocumentElementNamespace"

    Public Const ElementNameProperty As String = "ElementName"

    Public Const ElementNamespaceProperty As String = "ElementNamespace"

    Public Const CMName As String = "ConnectionManager"

    Public Const ElementStyle As String = "Child Element"

End Class
End Namespace
