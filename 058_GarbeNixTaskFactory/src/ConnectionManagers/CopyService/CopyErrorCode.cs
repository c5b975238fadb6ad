namespace GarbeNix.TaskFactory.ConnectionManagers.CopyService
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    [GeneratedCode("System.Xml", "4.0.30319.18058"), XmlType(Namespace="http://schemas.microsoft.com/sharepoint/soap/"), Serializable]
    public enum CopyErrorCode
    {
        Success,
        DestinationInvalid,
        DestinationMWS,
        SourceInvalid,
        DestinationCheckedOut,
        InvalidUrl,
        Unknown
    }
}
