using System;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper.DataDrivenTesting;
using GarbeNix.LegiTest.Core.Schema;
using ComparisonSide = GarbeNix.LegiTest.Core.Wizards.InteractiveComparison.ComparisonSide;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class DataDrivenTestingTests
    {
        [Fact]
        public void EditingTheQueryOfASourceWhoseConnectionIsGoneKeepsItsProviderId()
        {
            var test = Blank<ITest>.Create();
            var providerId = Guid.NewGuid();
            var target = new DataDrivenDataTarget(test) { GridDataProviderId = providerId, Query = "SELECT 1" };
            var viewModel = new DataDrivenTestingControlViewModel(new InlineDispatcher(), Blank<IExtendedDialogProvider>.Create())
            {
                Target = target,
                Data = new ComparisonSide(test, Guid.Empty) { Query = "SELECT 1" }
            };
            // SetSource (behind the suite's licence check) ends so: no connection matched the saved id, the handler is hooked.
            var handler = typeof(DataDrivenTestingControlViewModel).GetMethod("DataOnPropertyChanged", BindingFlags.Instance | BindingFlags.NonPublic);
            viewModel.Data.PropertyChanged += (PropertyChangedEventHandler)Delegate.CreateDelegate(typeof(PropertyChangedEventHandler), viewModel, handler);

            viewModel.Data.Query = "SELECT 2";

            Assert.Equal("SELECT 2", target.Query);
            Assert.Equal(providerId, target.GridDataProviderId);
        }

        private sealed class InlineDispatcher : IDispatcher
        {
            public void BeginInvoke(Action action) { action(); }
            public void Invoke(Action action) { action(); }
        }

        /// <summary>An object of interface T whose members do nothing and return their type's default.</summary>
        private sealed class Blank<T> : RealProxy
        {
            private Blank() : base(typeof(T)) { }

            public static T Create() { return (T)new Blank<T>().GetTransparentProxy(); }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                return new ReturnMessage(type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null, null, 0, call.LogicalCallContext, call);
            }
        }
    }
}
