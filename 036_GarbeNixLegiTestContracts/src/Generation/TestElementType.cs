#region using

using System;

#endregion using

namespace GarbeNix.LegiTest.Contracts.Generation
{
    [Flags]
    public enum TestElementType
    {
        Invalid = 0,
        Test,
        Step,
        /// <summary>
        /// Implicitly 3, the same bits as Test and Step combined.
        /// </summary>
        Data
    }
}
