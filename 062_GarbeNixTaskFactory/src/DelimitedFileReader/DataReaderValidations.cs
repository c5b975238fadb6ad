/*
 * Flag bits for reader checks that combine with bitwise OR; None is zero.
 */
using System;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    [Flags]
    public enum DataReaderValidations
    {
        None = 0,
        IsInitialized = (1 << 0),
        IsNotClosed = (1 << 1),
    }
}
