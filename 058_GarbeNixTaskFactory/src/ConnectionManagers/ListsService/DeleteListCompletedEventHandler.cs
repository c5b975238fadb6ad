namespace GarbeNix.TaskFactory.ConnectionManagers.ListsService
{
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    [GeneratedCode("System.Web.Services", "4.0.30319.17929")]
    public delegate void DeleteListCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
}
