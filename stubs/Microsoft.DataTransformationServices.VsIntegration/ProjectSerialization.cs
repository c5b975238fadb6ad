// Stand-in for SSDT's Microsoft.DataTransformationServices.VsIntegration (the .dtproj project file model read with
// XmlSerializer); written from the callers in GarbeNix.Common.Providers.Ssis2017 (ProjectReader).
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.DataWarehouse.VsIntegration.Shell.Project.Configuration;

namespace Microsoft.DataTransformationServices.Project
{
    /// <summary>The configuration options of an Integration Services project.</summary>
    public class DataTransformationsProjectConfigurationOptions : ProjectConfigurationOptions
    {
        public string OutputPath { get; set; }
    }
}

namespace Microsoft.DataTransformationServices.Project.ComponentModel
{
    /// <summary>How the project's packages are deployed.</summary>
    public enum DeploymentModel
    {
        Package,
        Project
    }
}

namespace Microsoft.DataTransformationServices.Project.Serialization
{
    using Microsoft.DataTransformationServices.Project.ComponentModel;

    /// <summary>The root &lt;Project&gt; element of a .dtproj file.</summary>
    [XmlRoot("Project", Namespace = "")]
    public class ProjectSerialization
    {
        public string ProductVersion { get; set; }

        public string SchemaVersion { get; set; }

        public DeploymentModel DeploymentModel { get; set; }

        [XmlArray("Configurations")]
        [XmlArrayItem("Configuration")]
        public List<ProjectConfiguration> Configurations { get; set; } = new List<ProjectConfiguration>();

        [XmlElement("DeploymentModelSpecificContent")]
        public DeploymentModelSpecificContent DeploymentModelSpecificContent { get; set; }

        /// <summary>The &lt;Manifest&gt; element: its content is the project manifest, or the manifest encrypted.</summary>
        [XmlIgnore]
        public XmlNode DeploymentModelSpecificXmlNode => DeploymentModelSpecificContent?.Manifest;
    }

    /// <summary>The &lt;DeploymentModelSpecificContent&gt; element of a .dtproj file.</summary>
    public class DeploymentModelSpecificContent
    {
        [XmlAnyElement("Manifest")]
        public XmlElement Manifest { get; set; }
    }
}
