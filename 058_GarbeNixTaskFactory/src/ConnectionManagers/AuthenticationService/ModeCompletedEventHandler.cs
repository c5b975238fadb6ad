namespace GarbeNix.TaskFactory.ConnectionManagers.AuthenticationService
{
    using System.CodeDom.Compiler;

    [GeneratedCode("System.Web.Services", "4.0.30319.17929")]
    public delegate void ModeCompletedEventHandler(object sender, ModeCompletedEventArgs e);
}
