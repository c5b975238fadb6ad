/*
 * Lists the login outcomes a login call can report, serialized as XML under the SOAP namespace
 * given in XmlType.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    [Serializable, XmlType(Namespace="http://schemas.microsoft.com/sharepoint/soap/"), GeneratedCode("System.Xml", "4.0.30319.18058")]
    public enum LoginErrorCode
    {
        NoError,
        NotInFormsAuthenticationMode,
        PasswordNotMatch
    }
}
