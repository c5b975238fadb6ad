namespace GarbeNix.TaskFactory.ConnectionManagers.ListsService
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    [GeneratedCode("System.Web.Services", "4.0.30319.17929")]
    public partial class GetListCompletedEventArgs : AsyncCompletedEventArgs
    {
        private object[] results;

        internal GetListCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }
    }
}
