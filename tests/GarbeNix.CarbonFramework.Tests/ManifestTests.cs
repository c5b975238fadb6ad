using System;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using Xunit;

namespace GarbeNix.CarbonFramework.Tests
{
    /// <summary>
    /// The comparison manifest of a stored comparison result (ResultManifest). The result's two trees
    /// cannot be stored here: XmlCarbonObjectPersister needs a CarbonObjectRoot, whose constructor runs
    /// the licence check (it refuses here).
    /// </summary>
    public class ManifestTests
    {
        private sealed class FileProviderEntry : ICarbonProviderEntry
        {
            public FileProviderEntry(Guid uniqueId)
            {
                UniqueId = uniqueId;
            }

            public Guid CompatibilityGroupId { get { return UniqueId; } }

            public string DescriptiveName { get { return "Files"; } }

            public IOptionGroup ExpectedCreationParameters
            {
                get
                {
                    var group = new OptionGroup("Options", "Source", "Where the files are");
                    group.Add(new StringOption("Folder", "Folder", "The folder", string.Empty, true));
                    return group;
                }
            }

            public Guid UniqueId { get; private set; }

            public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters) { throw new NotSupportedException(); }

            public CarbonProviderEditor CreateUserEditorControl() { throw new NotSupportedException(); }

            public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters) { throw new NotSupportedException(); }
        }

        [Fact]
        public void ComparisonManifestRoundTripsThroughXml()
        {
            var left = new FileProviderEntry(Guid.NewGuid());
            var right = new FileProviderEntry(Guid.NewGuid());
            CarbonProviderSetManager.Initialize();
            CarbonProviderSetManager.AddProviderEntry(left);
            CarbonProviderSetManager.AddProviderEntry(right);
            var leftOptions = left.ExpectedCreationParameters;
            leftOptions.StringOptions["Folder"] = "/srv/a";
            var rightOptions = right.ExpectedCreationParameters;
            rightOptions.StringOptions["Folder"] = "/srv/b";
            var manifest = new ComparisonManifest("Nightly", left.UniqueId, leftOptions, right.UniqueId, rightOptions) { IgnoreCase = true };

            var loaded = new ComparisonManifest();
            loaded.FromXElement(manifest.ToXElement());

            Assert.Equal("Nightly", loaded.ComparisonName);
            Assert.Equal(left.UniqueId, loaded.LeftUniqueId);
            Assert.Equal(right.UniqueId, loaded.RightUniqueId);
            Assert.Equal("/srv/a", loaded.LeftOptions.StringOptions["Folder"]);
            Assert.Equal("/srv/b", loaded.RightOptions.StringOptions["Folder"]);
            Assert.True(loaded.IgnoreCase && loaded.IgnoreLineEndings && !loaded.TrimSpaces);
        }
    }
}
