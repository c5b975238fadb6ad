// Stand-in for SSDT's Microsoft.DataWarehouse.VsIntegration (project configurations of a BI project file);
// written from the callers in GarbeNix.Common.Providers.Ssis2017 (ProjectReader).
using System;
using System.Xml.Serialization;

namespace Microsoft.DataWarehouse.VsIntegration.Shell.Project.Configuration
{
    /// <summary>How far the serializer goes into the configuration options: the base type only or the concrete type.</summary>
    public enum SerializationLevel
    {
        Base,
        Concrete
    }

    /// <summary>One &lt;Configuration&gt; of a project file: its name and its options.</summary>
    public class ProjectConfiguration
    {
        public string Name { get; set; }

        public object Options { get; set; }
    }

    /// <summary>Base of a project type's configuration options.</summary>
    public class ProjectConfigurationOptions
    {
        /// <summary>
        ///     Makes the serializer read each configuration's &lt;Options&gt; element as <paramref name="optionsType" />
        ///     (concrete level) or as the base type.</summary>
        public static void PrepareSerializationOverrides(Type optionsType, SerializationLevel level, XmlAttributeOverrides overrides)
        {
            if (optionsType == null)
                throw new ArgumentNullException(nameof(optionsType));
            if (overrides == null)
                throw new ArgumentNullException(nameof(overrides));

            var attributes = new XmlAttributes();
            attributes.XmlElements.Add(new XmlElementAttribute("Options", level == SerializationLevel.Concrete ? optionsType : typeof(ProjectConfigurationOptions)));
            overrides.Add(typeof(ProjectConfiguration), nameof(ProjectConfiguration.Options), attributes);
        }
    }
}
