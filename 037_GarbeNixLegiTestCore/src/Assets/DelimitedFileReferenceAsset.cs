using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Xml.Linq;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Helper;
using System.CodeDom;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Actions;

namespace GarbeNix.LegiTest.Core.Assets
{
    /// <summary>
    /// Represents a Delimited File
    /// </summary>
    public class DelimitedFileReferenceAsset : DelimitedDataAsset
     {
        internal const string DefaultAssetName = "Delimited File Reference";

         public DelimitedFileReferenceAsset()
            : base(DefaultAssetName, UniqueAssetTypeId)
        {
            IconGeometry = "M5.9,19.9L12.9,19.9C13.5,19.9 13.9,20.4 13.9,20.9 13.9,21.5 13.5,21.9 12.9,21.9L5.9,21.9C5.4,21.9 4.9,21.5 4.9,20.9 4.9,20.4 5.4,19.9 5.9,19.9z M6,16L15,16C15.5,16 16,16.4 16,17 16,17.5 15.5,18 15,18L6,18C5.4,18 5.0,17.5 5,17 5.0,16.4 5.4,16 6,16z M6,12L18,12C18.5,12 19,12.4 19,13 19,13.5 18.5,14 18,14L6,14C5.4,14 5.0,13.5 5,13 5.0,12.4 5.4,12 6,12z M17,3.4L17,7.0 20.6,7.0z M2,2L2,30 22.0,30 22.0,9.0 15,9.0 15,2z M2,0L16.4,0 24.0,7.5 24.0,30C24.0,31.1,23.1,32,22.0,32L2,32C0.8,32,0,31.1,0,30L0,2C0,0.8,0.8,0,2,0z";
        }

        public static readonly Guid UniqueAssetTypeId = new Guid("80A04F55-A743-47CA-8230-779009CF1753");

        const string XElementName_FileName = "fileName";

        protected override void ReadAssetContent(System.IO.Stream stream)
        {
            base.ReadAssetContent(stream);
            // The file name is taken from the stored format, so it follows the content that was
            // just read. It keeps the metadata value when no format was stored.
            if (this.FileInformation != null)
                FileName = this.FileInformation.FileName;
        }

        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            // The file name is read from the asset metadata. ReadAssetContent may later replace it
            // with the name held in the stored format.
            FileName = element.GetChildAttributeValue(XElementName_FileName);
        }


        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            // The file name is written as a "fileName" attribute, the same name that
            // ReadAssetMetadata looks for.
            element.Add(FileName.ToXAttribute(XElementName_FileName));
        }

        /// <summary>
        /// Verifies that this test asset has a file name and a delimiter character 
        /// specified.
        /// </summary>
        protected override void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider)
        {
            if (errors == null)
                throw new ArgumentNullException("errors");
            if (parameterProvider == null)
                throw new ArgumentNullException("parameterProvider");

            // check for file name
            if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => this.FileName)))
            {
                errors.Add(Strings.DelimitedFileReferenceAsset_Validate_No_file_name_entered);
            }
        }

        /// <summary>
        /// Gets a value indicating this asset represents a file on disk.
        /// </summary>
        public override bool IsFileBased
        {
            get { return true; }
        }

        /// <summary>
        /// The stream-loaded implementation of <see cref="BinaryAsset.ReadToVariable"/>.
        /// Reads from a file into a variable of type <c>IStreamSource</c>.
        /// </summary>
        /// <param name="variableName">The name of the variable to assign the result to.</param>
        /// <returns>A sequence of code statements representing the new variable definition.</returns>
        public override IEnumerable<CodeStatement> ReadToVariable(string variableName)
        {
            // The base statements declare the variable first. The reassignment after them sets its
            // FileName from the parameter value when the test runs.
            foreach(CodeStatement statement in base.ReadToVariable(variableName))
            {
                yield return statement;
            }
            yield return GetParameterReassignmentExpression(variableName, () => this.FileName);
        }

        /// <summary>
        /// Gets the names of the properties of this asset that can be parameterized.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // This name must match the FileName property, because it is used to look up
                // parameter values for that property.
                yield return "FileName";
            }
        }

        /// <summary>
        /// Gets the file name after parameter values have been applied.
        /// </summary>
        public string EffectiveFileName
        {
            get { return this.GetParameterizedValue(() => FileName); }
        }
    }
}
