using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using GarbeNix.CarbonFramework;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Ssis.Tests
{
    public class MetadataRefreshTests
    {
        [Fact]
        public void ExecuteTaskRefreshReadsThePackageMetadataOffTheDispatcherThread()
        {
            var dispatcher = new InlineDispatcher();
            var package = new RecordingPackage { Dispatcher = dispatcher };
            var viewModel = new ExecuteTaskEditorViewModel(Guid.NewGuid(), dispatcher, Blank<IExtendedDialogProvider>.Create(name => null));
            viewModel.SetElement(new ExecuteTaskAction { PackageHolderKey = "package", OwningTest = OwnerOf(package) });
            viewModel.RefreshedHandler = (sender, args) => { };

            viewModel.RefreshCommand.Execute(null);
            WhileBusy(() => viewModel.IsBusy);

            Assert.Equal(new[] { true, false }, new[] { package.Refreshed, package.RefreshedOnDispatcher });
        }

        [Fact]
        public void PropertyAccessRefreshReadsThePackageMetadataOffTheDispatcherThread()
        {
            var dispatcher = new InlineDispatcher();
            var package = new RecordingPackage { Dispatcher = dispatcher };
            var viewModel = new PropertyAccessEditorViewModel(Guid.NewGuid(), dispatcher, Blank<IExtendedDialogProvider>.Create(name => null), false);
            viewModel.SetElement(new GetPropertiesAction { PackageHolderKey = "package", OwningTest = OwnerOf(package) });

            viewModel.RefreshCommand.Execute(null);
            WhileBusy(() => viewModel.IsBusy);

            Assert.Equal(new[] { true, false }, new[] { package.Refreshed, package.RefreshedOnDispatcher });
        }

        private static ITest OwnerOf(RecordingPackage package)
        {
            var resource = new TestResource(package, "package", typeof(PackageHolder).FullName, "Package");
            return Blank<ITest>.Create(name => name == "GetAvailableTestResources" ? new ITestResource[] { resource } : null);
        }

        private static void WhileBusy(Func<bool> isBusy)
        {
            var clock = Stopwatch.StartNew();
            while (isBusy() && clock.Elapsed < TimeSpan.FromSeconds(10))
            {
                Thread.Sleep(10);
            }
        }

        /// <summary>Runs each action at once, noting while one runs as the dispatcher thread would.</summary>
        private sealed class InlineDispatcher : IDispatcher
        {
            public bool Dispatching { get; private set; }

            public void BeginInvoke(Action action) { Invoke(action); }

            public void Invoke(Action action)
            {
                Dispatching = true;
                try { action(); }
                finally { Dispatching = false; }
            }
        }

        /// <summary>A package step whose metadata reload notes whether it ran on the dispatcher.</summary>
        private sealed class RecordingPackage : LoadPackageAction, IPackageStructureProvider
        {
            public InlineDispatcher Dispatcher { get; set; }
            public bool Refreshed { get; private set; }
            public bool RefreshedOnDispatcher { get; private set; }

            SsisItem IPackageStructureProvider.Structure
            {
                get { return new SsisItem(new CarbonObject("Orders", "Microsoft.SqlServer.Dts.Runtime.Package")); }
            }

            void IPackageStructureProvider.RefreshMetadata()
            {
                Refreshed = true;
                RefreshedOnDispatcher = Dispatcher.Dispatching;
            }
        }

        /// <summary>An object of interface T that answers each call by member name, or with the default.</summary>
        private sealed class Blank<T> : RealProxy
        {
            private readonly Func<string, object> _answer;

            private Blank(Func<string, object> answer) : base(typeof(T)) { _answer = answer; }

            public static T Create(Func<string, object> answer) { return (T)new Blank<T>(answer).GetTransparentProxy(); }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                var result = _answer(call.MethodName) ?? (type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null);
                return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
            }
        }
    }
}
