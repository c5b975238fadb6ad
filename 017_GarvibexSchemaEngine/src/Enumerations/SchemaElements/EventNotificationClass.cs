/*
 * Enumerates event notification classes by numeric value.
 */
using System;

using GarbeNix.Common.Sql.Attributes;

namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    [Serializable]
    public enum EventNotificationClass
    {
        Database = 0,
        /// <summary>
        /// Queue takes the implicit value 1, following Database's 0.
        /// </summary>
        Queue,
        Server = 100
    }
}
