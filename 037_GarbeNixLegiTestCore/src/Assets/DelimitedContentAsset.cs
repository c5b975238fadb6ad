using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Wrappers;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.UI;
using System.CodeDom;
using GarbeNix.LegiTest.HostIntegration;
using System.IO;

namespace GarbeNix.LegiTest.Core.Assets
{
    /// <summary>
    /// Contains delimited data as a plain text value. 
    /// </summary>
    public class DelimitedContentAsset : DelimitedDataAsset
    {
        /// <summary>
        /// The display name.
        /// </summary>
        internal const string DisplayName = "Delimited Content";

        // Static
        /// <summary>
        /// Gets the unique type identifier for this asset.
        /// </summary>
        public static readonly Guid UniqueAssetTypeId = new Guid("B65AA4F7-D205-4E4D-99D6-D372FF879EC1");
        

        /// <summary>
        /// Instantiates a new <see cref="DelimitedContentAsset" />.
        /// </summary>
        public DelimitedContentAsset()
            : base(DisplayName, UniqueAssetTypeId)
        {
            IconGeometry = "M5.9,19.9L12.9,19.9C13.5,19.9 13.9,20.4 13.9,20.9 13.9,21.5 13.5,21.9 12.9,21.9L5.9,21.9C5.4,21.9 4.9,21.5 4.9,20.9 4.9,20.4 5.4,19.9 5.9,19.9z M6,16L15,16C15.5,16 16,16.4 16,17 16,17.5 15.5,18 15,18L6,18C5.4,18 5.0,17.5 5,17 5.0,16.4 5.4,16 6,16z M6,12L18,12C18.5,12 19,12.4 19,13 19,13.5 18.5,14 18,14L6,14C5.4,14 5.0,13.5 5,13 5.0,12.4 5.4,12 6,12z M17,3.4L17,7.0 20.6,7.0z M2,2L2,30 22.0,30 22.0,9.0 15,9.0 15,2z M2,0L16.4,0 24.0,7.5 24.0,30C24.0,31.1,23.1,32,22.0,32L2,32C0.8,32,0,31.1,0,30L0,2C0,0.8,0.8,0,2,0z";
        }
        /// <summary>
        /// The parameter value, when one is supplied, replaces the stored content before the empty
        /// check. A run that passes non-blank content through the parameter therefore validates
        /// even when the stored content is empty.
        /// </summary>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            if (errors == null)
            {
                throw new ArgumentNullException("errors");
            }

            if (parameterProvider == null)
            {
                throw new ArgumentNullException("parameterProvider");
            }


            // FileInformation may be null here, in which case the default passed to the parameter
            // lookup is null and only a parameter can satisfy the check.
            if (String.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, "FileContent", FileInformation?.FileContent)))
            {
                errors.Add(Properties.Strings.DelimitedContentAsset_Validate_No_file_content_entered);
            }
        }

        public override bool IsFileBased
        {
            // The content lives inside the asset itself rather than in an external file.
            get { return false; }
        }

        protected override void ReadAssetContent(Stream stream)
        {
            base.ReadAssetContent(stream);
            // The loaded content is copied into FileContent so that the parameterizable property
            // reflects what was read.
            FileContent = FileInformation?.FileContent;
        }

        /// <summary>
        /// Nothing beyond the base content is stored, so no metadata is read or written.
        /// </summary>
        protected override void ReadAssetMetadata(XElement element)
        {
            
        }

        protected override void WriteAssetMetadata(XElement element)
        {
            
        }

        /// <summary>
        /// Reads this asset's content from the file system into a variable.
        /// Overriden to support passing the file content as a parameter.
        /// </summary>
        /// <param name="variableName">The name of the variable where the content should be read.</param>
        /// <returns>A sequence of C# statements.</returns>
        public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
        {
            // The base statements run first, so the reassignment below replaces the value they
            // load whenever a parameter is supplied.
            foreach (CodeStatement statement in base.ReadToVariable(variableName))
            {
                yield return statement;
            }

            yield return GetParameterReassignmentExpression(variableName, () => FileContent);
        }

        /// <summary>
        /// Gets the names of the parameternizable properties.
        /// </summary>
        public override IEnumerable<String> ParameterizablePropertyNames
        {
            get
            {
                // This name must match the one used in ValidateSpecificParameters and the
                // FileContent property for parameter overrides to apply.
                yield return "FileContent";
            }
        }

        /// <summary>
        /// Gets the effective file content.
        /// </summary>
        public string EffectiveFileContent
        {
            get { return GetParameterizedValue(() => FileContent); }
        }
    }
}
