' Holds fixed user-facing text and default names for an XML destination component: error messages
' for a missing or wrong connection manager, input names, default root and row element names, and
' descriptions of its settings. As Friend constants, their values are compiled into each caller in
' this assembly.
Imports ZENMEFEN.TaskFactory
Friend Class MessageStrings

    Public Const NoConnectionManagerFound As String = "No connection manager found on this component."

    Public Const FileConnectionManagerRequired As String = "The XML Destination requires a File Connection Manager."

    Public Const XmlInputName As String = "XML Input"

    Public Const XmlDestinationInputName As String = "XML Destination Input"

    Public Const DefaultRowElementName As String = "row"

    Public Const ConnectionManagerDescription As String = "File Connection manager for this destination"

    Public Const RootElementNameDescription As String = "The name of the top level element"

    Public Const RootElementNamespaceDescription As String = "The namespace for the top level element"

    Public Const DefaultRootElementName As String = "document"

    Public Const XmlNameDescription As String = "The name of the element or attribute corresponding to this column"

    Public Const StyleDescription As String = "Whether this column is represented as an element or attribute"

End Class
