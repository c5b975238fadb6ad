' Defines the string keys under which the address parse component's settings are stored, with
' component-wide keys first and per-output-column keys last. Custom properties are found by name,
' so editing a value here stops it matching any property stored under the old string.
Namespace AddressParseTransform
    Public Class CustomProperties
        Public Const PROPERTY_COLUMNS_SOURCE As String = "ColumnsSource"
        Public Const PROPERTY_ADDRESS1_SOURCE As String = "Address1Source"
        Public Const PROPERTY_ADDRESS2_SOURCE As String = "Address2Source"
        ''' <summary>
        ''' The stored keys read "City1Source" and "State1Source", unlike the constant names that
        ''' hold them.
        ''' </summary>
        Public Const PROPERTY_CITY_SOURCE As String = "City1Source"
        Public Const PROPERTY_STATE_SOURCE As String = "State1Source"
        Public Const PROPERTY_POSTALCODE_SOURCE As String = "PostalCodeSource"
        Public Const PROPERTY_INCLUDE_HIGHQUALITY As String = "IncludeOnlyHighQualityAddresses"
        Public Const PROPERTY_NON_PARSEABLE_ACTION As String = "NonParseableAction"
        Public Const PROPERTY_OUTPUT_COLUMNS As String = "OutputColumns"
        Public Const PROPERTY_OUTPUT_CASE As String = "OutputCase"
        Public Const PROPERTY_REPLACE_NULL_TEXT As String = "ReplaceNullText"

        Public Const COLUMNPROPERTY_ACTION As String = "Action"
        Public Const COLUMNPROPERTY_ADDRESSCOLUMNNAME As String = "AddressDataColumn"
    End Class
End Namespace
