/*
 * Implements IObjectWriter with a WriteObject that throws NotImplementedException for every input.
 */
using System;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssis2017
{
    class SsisWriter : IObjectWriter
    {
        public void WriteObject(ICarbonObject @object)
        {
            throw new NotImplementedException();
        }
    }
}
