namespace GarbeNix.TaskFactory.ConnectionManagers.CopyService
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    [GeneratedCode("System.Web.Services", "4.0.30319.17929")]
    public partial class CopyIntoItemsCompletedEventArgs : AsyncCompletedEventArgs
    {
        private object[] results;

        internal CopyIntoItemsCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }
    }
}
