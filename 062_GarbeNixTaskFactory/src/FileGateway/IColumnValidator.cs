/*
 * Checks one row's column name/value pairs and returns a bool result.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.FileGateway
{
    public interface IColumnValidator
    {
        bool ValidateColumns(ICollection<KeyValuePair<string, object>> columns);
    }
}
