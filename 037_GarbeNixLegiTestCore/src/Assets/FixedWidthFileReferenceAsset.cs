/*
 * Defines a fixed-width asset that points to a file by name. FileName is stored as an attribute in
 * the XML metadata. When content is read and a format description is present, FileName is replaced
 * by the name held in that description. Validation resolves FileName through the parameter
 * provider and reports it if it is blank. FileName is also the one parameterizable property, and
 * generated code reassigns it from parameters after the base read.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using System.CodeDom;
using GarbeNix.LegiTest.Core.Helper;
using System.Xml.Linq;


namespace GarbeNix.LegiTest.Core.Assets
{
    public class FixedWidthFileReferenceAsset : FixedWidthDataAsset
    {
        /// <summary>
        /// Every instance passes this fixed id to the base constructor as its asset type id.
        /// </summary>
        public static readonly Guid UniqueAssetTypeId = new Guid("2D22C3F1-3B27-453C-8663-14AD0FC17CC4");
        private const string FileNameAttributeName = "fileName";
        internal const string DefaultAssetName = "Fixed Width File Reference";

        public FixedWidthFileReferenceAsset()
            : base(DefaultAssetName, UniqueAssetTypeId)
        {
            IconGeometry =
            "M5.9,19.9L12.9,19.9C13.5,19.9 13.9,20.4 13.9,20.9 13.9,21.5 13.5,21.9 12.9,21.9L5.9,21.9C5.4,21.9 4.9,21.5 4.9,20.9 4.9,20.4 5.4,19.9 5.9,19.9z M6,16L15,16C15.5,16 16,16.4 16,17 16,17.5 15.5,18 15,18L6,18C5.4,18 5.0,17.5 5,17 5.0,16.4 5.4,16 6,16z M6,12L18,12C18.5,12 19,12.4 19,13 19,13.5 18.5,14 18,14L6,14C5.4,14 5.0,13.5 5,13 5.0,12.4 5.4,12 6,12z M17,3.4L17,7.0 20.6,7.0z M2,2L2,30 22.0,30 22.0,9.0 15,9.0 15,2z M2,0L16.4,0 24.0,7.5 24.0,30C24.0,31.1,23.1,32,22.0,32L2,32C0.8,32,0,31.1,0,30L0,2C0,0.8,0.8,0,2,0z";
        }

        /// <summary>
        /// After the serialized content is read, FileName is taken from it, replacing the value
        /// read from metadata; it keeps the metadata value if no content was stored.
        /// </summary>
        protected override void ReadAssetContent(System.IO.Stream stream)
        {
            base.ReadAssetContent(stream);

            if (this.FileInformation != null)
                FileName = this.FileInformation.FileName;
        }

        /// <summary>
        /// The file name is read from the attribute that WriteAssetMetadata writes, and both use
        /// the same constant name.
        /// </summary>
        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException(nameof(element));

            FileName = element.GetChildAttributeValue(FileNameAttributeName);
        }

        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException(nameof(element));

            element.Add(FileName.ToXAttribute(FileNameAttributeName));
        }

        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            if (errors == null)
                throw new ArgumentNullException(nameof(errors));

            if (parameterProvider == null)
                throw new ArgumentNullException(nameof(parameterProvider));

            // The check uses the value resolved for this asset's UniqueId, so a parameter override
            // counts. A null, empty or whitespace name adds the error.
            if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => FileName)))
            {
                errors.Add(Strings.DelimitedFileReferenceAsset_Validate_No_file_name_entered);
            }
        }

        public override bool IsFileBased
        {
            get { return true; }
        }

        /// <summary>
        /// The base statements fill the variable first, and then its FileName is reassigned from
        /// the parameter value. Generated code thus uses the effective name, not the stored one.
        /// </summary>
        public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
        {
            foreach (var statement in base.ReadToVariable(variableName))
                yield return statement;

            yield return GetParameterReassignmentExpression(variableName, () => FileName);
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // The name given here matches the property that the FileName lambdas point to in
                // ReadToVariable and EffectiveFileName.
                yield return "FileName";
            }
        }

        /// <summary>
        /// This is the value of FileName after parameter resolution, and it can differ from the
        /// stored FileName.
        /// </summary>
        public string EffectiveFileName
        {
            get { return GetParameterizedValue(() => FileName); }
        }
    }
}
