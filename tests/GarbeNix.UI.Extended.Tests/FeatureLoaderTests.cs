using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using ActivityLogs;
using GarbeNix.UI.Extensibility.Interfaces;
using Microsoft.CSharp;
using Xunit;

namespace GarbeNix.UI.Extended.Tests
{
    public class FeatureLoaderTests
    {
        private const string PluginSource = @"
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Drawing;
using GarbeNix.Common.Interfaces;
using GarbeNix.Common.Options;
using GarbeNix.UI.Enums;
using GarbeNix.UI.Events.Global;
using GarbeNix.UI.Extensibility;
using GarbeNix.UI.Extensibility.Interfaces;

namespace TestPlugin
{
    [Export(typeof(IFeature))]
    public class CsvFeature : IFeature
    {
        public IEnumerable<IUserActionCategory> ActionCategories { get { return new IUserActionCategory[0]; } }
        public IEnumerable<IStatusBarLabel> AdditionalStatusBarLabels { get { return new IStatusBarLabel[0]; } }
        public string Description { get { return ""CSV files""; } }
        public bool IsListable { get { return true; } }
        public bool IsSavable { get { return false; } }
        public bool IsSingleton { get { return false; } }
        public bool IsStartPage { get { return false; } }
        public string ItemNoun { get { return ""file""; } }
        public Image LargeImage { get { return null; } }
        public IOptionCategoryCollection Options { get { return null; } }
        public string ProductName { get { return ""Test""; } }
        public IEnumerable<ProductRoleType> ProductRoleTypes { get { return new ProductRoleType[0]; } }
        public Image SmallImage { get { return null; } }
        public IEnumerable<IFileType> SupportedFileTypes { get { return new IFileType[0]; } }
        public string TechnologyName { get { return ""CSV""; } }
        public IEnumerable<TechnologyType> TechnologyTypes { get { return new TechnologyType[0]; } }
        public string Title { get { return ""CSV viewer""; } }
        public Guid UniqueId { get { return new Guid(""6d1c7a52-2f4e-4b8e-9a51-0c1b7f3e8a11""); } }
        public IContentControl CreateControl(IFeatureTab host, IStartupContext context) { return null; }
    }

    [Export(typeof(ILicenseInfoProvider))]
    public class CsvLicenseInfo : ILicenseInfoProvider
    {
        public event EventHandler<LicenseInfoEventArgs> LicenseChanged { add { } remove { } }
        public LicenseInfo CurrentLicense { get { return null; } }
        public bool IsBeta { get { return false; } }
        public string ProductName { get { return ""Test""; } }
        public Uri PurchaseUri { get { return null; } }
        public bool DeactivateAssemblyLicense(bool silent) { return false; }
        public bool IsFeatureAvailable(IFeature feature) { return false; }
        public bool ModifyAssemblyLicense() { return false; }
        public LicenseInfo ValidateAssemblyLicense() { return null; }
    }
}";

        [Fact]
        public void LoaderFindsTheFeatureExportedByAPluginDllBesideTheProgram()
        {
            // The loader scans the folder of GarbeNix.UI.Extended.dll (and its subfolders) for *plugin.dll.
            var programFolder = Path.GetDirectoryName(typeof(FeatureLoader).Assembly.Location);
            var pluginFolder = Path.Combine(programFolder, "plugins-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(pluginFolder);
            try
            {
                var parameters = new CompilerParameters { OutputAssembly = Path.Combine(pluginFolder, "Xplugin.dll") };
                parameters.ReferencedAssemblies.AddRange(new[]
                {
                    "System.dll", "System.Core.dll", "System.Drawing.dll", "System.Windows.Forms.dll", "System.ComponentModel.Composition.dll",
                    typeof(IFeature).Assembly.Location, typeof(GarbeNix.Common.Interfaces.IFileType).Assembly.Location
                });
                var result = new CSharpCodeProvider().CompileAssemblyFromSource(parameters, PluginSource);
                Assert.False(result.Errors.HasErrors, string.Join(Environment.NewLine, result.Errors.Cast<CompilerError>()));

                var loader = new FeatureLoader();
                loader.LoadAvailableFeatures();

                var feature = loader.FindFeature(new Guid("6d1c7a52-2f4e-4b8e-9a51-0c1b7f3e8a11"));
                Assert.NotNull(feature);
                Assert.Equal("CSV viewer", feature.Title);
                Assert.Same(feature.GetType().Assembly, loader.LicenseInfoProviders.Single().GetType().Assembly);
            }
            finally
            {
                try { Directory.Delete(pluginFolder, true); } catch (IOException) { } catch (UnauthorizedAccessException) { }
            }
        }
    }
}
