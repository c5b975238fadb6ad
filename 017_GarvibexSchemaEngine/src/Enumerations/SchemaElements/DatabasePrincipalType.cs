/*
 * Database principal types: users of several kinds, application and database roles, and users
 * mapped to a certificate or an asymmetric key; None is 0.
 */
using System;
using GarbeNix.Common.Sql.Attributes;
using GarbeNix.Common.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable()]
    public enum DatabasePrincipalType
    {
        None,
        SqlUser,
        WindowsUser,
        WindowsGroup,
        ApplicationRole,
        DatabaseRole,
        UserMappedToACertificate,
        UserMappedToAnAsymmetricKey
    }
}
