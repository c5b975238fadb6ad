' Holds the strings shared by the data flow nugget component. Some fill its registration attribute
' (UI type, display name, icon, description, contact text). The rest are names of custom
' properties, input-column properties and the runtime connection, which the component's methods
' use to look those items up.
Namespace DynamicData
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DynamicData.UI.DynamicDataUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const DisplayName As String = "TF Data Flow Nugget Transform"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.DataFlowNugget.ico"
    Public Const Description As String = "Used to configure a data flow nugget transformation."
    Public Const ContactInfo As String = "Data Flow Nugget Transform;Example Tools, Inc; Task Factory (c) 2009 - 2016 Example Tools, Inc; http://www.vendor.example;support@vendor.example"

    Public Const VariableMappings As String = "VariableMappings"
    Public Const ConnectionManagerMappings As String = "ConnectionManagerMappings"
    Public Const DynamicDataPackage As String = "DataFlowNuggetPackage"
    ''' <summary>
    ''' Concatenation gives "DataFlowNuggetPackagePassword", the same literal CreateCustomProperties
    ''' uses, so Validate's lookup through this constant finds that property; renaming one side
    ''' alone breaks the match.
    ''' </summary>
    Public Const DynamicPackagePassword As String = DynamicDataPackage & "Password"
    Public Const MappedColumnID As String = "MappedColumnID"
    Public Const DynamicDataOutputColumnName As String = "OutputColumnName"
    Public Const DataFlowTaskID As String = "DataFlowTaskID"
    Public Const PackageLocation As String = "PackageLocation"
    Public Const ConnectionManager As String = "PackageLocationConnectionManager"
End Class
End Namespace
