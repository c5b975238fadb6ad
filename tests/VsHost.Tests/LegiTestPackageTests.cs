using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using EnvDTE;
using GarbeNix.LegiTest.Core.Publishing;
using GarbeNix.LegiTest.VsExtension;
using GarbeNix.LegiTest.VsExtension.ViewModels;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Xunit;

namespace VsHost.Tests
{
    public class LegiTestPackageTests
    {
        [Fact]
        public void RunningTestsAfterPublishIsKeptBetweenServersAndDroppedForTheFolder()
        {
            var viewModel = new PublishAssemblyDialogViewModel(Blank.Of<IDispatcher>(), Blank.Of<IExtendedDialogProvider>(), new string[0], new[] { "Release" });
            var folder = viewModel.AvailableTargets.Single();
            viewModel.SelectedPublishTarget = new ServerPublishTarget("http://tests-a/");
            viewModel.RunTestsAfterPublish = true;

            viewModel.SelectedPublishTarget = new ServerPublishTarget("http://tests-b/");
            var onSecondServer = viewModel.Target.RunTestsAfterPublish;
            viewModel.SelectedPublishTarget = folder;

            Assert.Equal(new[] { true, false }, new[] { onSecondServer, viewModel.Target.RunTestsAfterPublish });
        }

        [Fact]
        public void RenamingASuiteRenamesOnlyTheOutputFolderPartOfTheGeneratedNamespace()
        {
            // OnItemRenamed (behind the package's licence check) moves the suite's output folder so.
            var root = Path.Combine(Path.GetTempPath(), "LegiTestRename" + Guid.NewGuid().ToString("N"));
            var output = Path.Combine(root, "Orders_Output");
            Directory.CreateDirectory(output);
            File.WriteAllLines(Path.Combine(output, "Orders.cs"), new[] { "namespace OrdersApp.Orders_Output {", "}" });
            var folder = Blank.Of<ProjectItem>(call =>
                call.MethodName == "get_Name" ? "Orders_Output" : call.MethodName == "get_FileCount" ? (object)(short)1 : call.MethodName == "get_FileNames" ? output : null);
            var items = Blank.Of<ProjectItems>(call => call.MethodName == "GetEnumerator" ? new[] { folder }.GetEnumerator() : null);
            var project = Blank.Of<Project>(call => call.MethodName == "get_ProjectItems" ? items : null);
            try
            {
                typeof(VsExtensionPackage).GetMethod("MoveSolutionFolder", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { "{0}_Output", "Orders", "Sales", project, true });

                Assert.Equal("namespace OrdersApp.Sales_Output {", File.ReadLines(root + "\\Sales_Output\\Orders.cs").First());
            }
            finally
            {
                Directory.Delete(root, true);
            }
        }

        /// <summary>An object of an interface whose members answer as told, else with a blank of their type or the default.</summary>
        private sealed class Blank : RealProxy
        {
            private readonly Func<IMethodCallMessage, object> _answer;

            private Blank(Type type, Func<IMethodCallMessage, object> answer) : base(type) { _answer = answer ?? (call => null); }

            public static T Of<T>(Func<IMethodCallMessage, object> answer = null) { return (T)new Blank(typeof(T), answer).GetTransparentProxy(); }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                var result = _answer(call)
                    ?? (type.IsInterface ? new Blank(type, null).GetTransparentProxy() : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null);
                return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
            }
        }
    }
}
