using System;
using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.ViewModels;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Xunit;

namespace GarbeNix.Common.Providers.Ssis.Tests
{
    public class SsisSourceSelectorViewModelTests
    {
        [Fact]
        public void ValidateCommandIsOffWhileValidating()
        {
            var viewModel = new SsisSourceSelectorViewModel(new SsisSourceProvider(), new DialogProvider(null, "Test"),
                new InlineDispatcher(), false, false, (x, y) => { }, new PackageHelper());
            var seen = new List<bool>();
            viewModel.ValidateCommand.CanExecuteChanged += (sender, args) => seen.Add(viewModel.ValidateCommand.CanExecute(null));

            viewModel.IsValidating = true;
            viewModel.IsValidating = false;

            Assert.Equal(new[] { false, true }, seen);
        }

        private sealed class InlineDispatcher : IDispatcher
        {
            public void BeginInvoke(Action action) { action(); }
            public void Invoke(Action action) { action(); }
        }
    }
}
