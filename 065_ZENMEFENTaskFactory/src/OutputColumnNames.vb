''' <summary>
''' Holds the address field names as Public Shared String fields, each set to text identical to its
''' own field name; for example, StreetPreDirection holds "StreetPreDirection". Because these are
''' fields rather than constants, the values are read at run time, and any code matching column
''' names depends on them staying unchanged.
''' </summary>
Public Class OutputColumnNames
    Public Shared AddressLine1 As String = "AddressLine1"
    Public Shared AddressLine2 As String = "AddressLine2"
    Public Shared City As String = "City"
    Public Shared State As String = "State"
    Public Shared PostalCode As String = "PostalCode"
    Public Shared Country As String = "Country"
    Public Shared Quality As String = "Quality"
    Public Shared CSZQuality As String = "CSZQuality"
    Public Shared StreetNumber As String = "StreetNumber"
    Public Shared StreetName As String = "StreetName"
    Public Shared StreetSuffix As String = "StreetSuffix"
    Public Shared StreetPreDirection As String = "StreetPreDirection"
    Public Shared StreetPostDirection As String = "StreetPostDirection"
    Public Shared SuiteType As String = "SuiteType"
    Public Shared SuiteNumber As String = "SuiteNumber"
    Public Shared BoxType As String = "BoxType"
    Public Shared BoxTypeNumber As String = "BoxTypeNumber"
    Public Shared Box As String = "Box"
    Public Shared BoxNumber As String = "BoxNumber"
    Public Shared LeadingAddressData As String = "LeadingAddressData"
    Public Shared TrailingAddressData As String = "TrailingAddressData"
End Class
