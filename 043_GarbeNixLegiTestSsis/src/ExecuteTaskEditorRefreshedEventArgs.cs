/*
 * Carries the SsisItem given at construction, exposed to handlers through a read-only property.
 */
using System;
using GarbeNix.Common.Providers.Ssis;

namespace GarbeNix.LegiTest.Ssis
{
    public class ExecuteTaskEditorRefreshedEventArgs : EventArgs
    {
        public ExecuteTaskEditorRefreshedEventArgs(SsisItem ssisItem)
        {
            this.SsisItem = ssisItem;
        }

        public SsisItem SsisItem { get; private set; }
    }
}
