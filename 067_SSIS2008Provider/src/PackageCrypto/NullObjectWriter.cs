/*
 * An IObjectWriter whose single operation, WriteObject, throws NotImplementedException for any
 * object passed in, including null.
 */
using System;
using GarbeNix.CarbonFramework;

namespace PackageCrypto
{
    internal class NullObjectWriter : IObjectWriter
    {
        #region Constructors
        public NullObjectWriter()
        {
        }
        #endregion

        #region Object Writing
        public void WriteObject(ICarbonObject @object)
        {
            // The argument is never read, so nothing is written before the exception.
            throw new NotImplementedException();
        }
        #endregion
    }
}
