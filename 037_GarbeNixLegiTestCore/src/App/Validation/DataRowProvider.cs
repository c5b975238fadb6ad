/*
 * Adapts one DataRow to IRowDataProvider, so a row predicate can read that row's columns by name;
 * a null row is rejected at construction.
 */
using System;
using System.Data;
using GarbeNix.LegiTest.Core.Filtering;

namespace App.Validation
{
    internal class DataRowProvider : IRowDataProvider
    {
        private readonly DataRow _row;

        public DataRowProvider(DataRow row)
        {
            if (row == null)
                throw new ArgumentNullException(nameof(row));

            _row = row;
        }

        public object GetValue(string name)
        {
            return _row[name];
        }
    }
}
