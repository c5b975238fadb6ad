namespace GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    [GeneratedCode("System.Xml", "4.0.30319.18058"), Serializable, XmlType(Namespace="http://schemas.microsoft.com/sharepoint/soap/")]
    public enum AuthenticationMode
    {
        None,
        Windows,
        Passport,
        Forms
    }
}
