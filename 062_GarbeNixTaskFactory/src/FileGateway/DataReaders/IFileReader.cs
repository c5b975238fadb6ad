/*
 * Disposable record reader: call ReadNextRecord, then read values by header name or column
 * position; header names come back as an array.
 */
using System;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;

namespace GarbeNix.TaskFactory.FileGateway.DataReaders
{
    public interface IFileReader :IDisposable
    {
        bool ReadNextRecord();
        object this[string field] { get; }
        object this[int index] { get; }
        string[] GetColumnHeaderNames { get; }
    }
}
