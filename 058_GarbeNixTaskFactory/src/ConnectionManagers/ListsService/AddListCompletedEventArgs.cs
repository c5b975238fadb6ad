namespace GarbeNix.TaskFactory.ConnectionManagers.ListsService
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    [GeneratedCode("System.Web.Services", "4.0.30319.17929")]
    public partial class AddListCompletedEventArgs : AsyncCompletedEventArgs
    {
        private object[] results;

        internal AddListCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }
    }
}
