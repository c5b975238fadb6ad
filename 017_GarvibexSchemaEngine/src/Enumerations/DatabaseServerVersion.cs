/*
 * Server versions whose explicit values rise with each later release, so versions compare
 * numerically; Unknown is -1 and SqlServerUnknown is 0, the default.
 */
using System;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum DatabaseServerVersion
    {
        Unknown = -1,
        SqlServerUnknown = 0,
        SqlServer2000 = 8,
        SqlServer2005 = 9,
        SqlServer2008 = 10,
        SqlServer2012 = 11,
        SqlServer2014 = 12,
        SqlServer2016 = 13,
        SqlServer2017 = 14
    }
}
