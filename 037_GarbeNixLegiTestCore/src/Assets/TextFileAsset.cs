/*
 * Defines a string-valued test asset for text files, registered under its own type id and the
 * text-file asset group and placed in the file test category. Its Value property reads and writes
 * the same backing field as FileContent. Validation passes no matter what the parameters hold.
 */
namespace GarbeNix.LegiTest.Core.Assets
{
    using Contracts.Core;
    using Core.Categories;
    using Properties;
    using System;
    using GarbeNix.Common.Wrappers;

    public class TextFileAsset : StringAsset
    {
        internal const string TextFileDisplayName = "Text File";
        public static readonly Guid UniqueAssetTypeId = new Guid("922645B7-C54E-4F0A-A9D7-C0F96F2F3D19");

        private string _fileContent;

        public TextFileAsset()
            : base(TextFileDisplayName, UniqueAssetTypeId, CoreAssetGroups.TextFiles)
        {
            TestCategory = FileTestCategory.Instance;
            IconGeometry = "F1M10.795,12.19L10.795,6.114 6.493,6.114 6.493,1.812 1.811,1.812 1.811,12.19z M7.244,0L12.606,5.362 12.606,14 0,14 0,0z";
        }

        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            // Any content passes, including a null or empty FileContent.
            return ValidationResult.Valid;
        }

        public string FileContent { get { return _fileContent; } set { _fileContent = value; } }

        public override string Value
        {
            get  {   return FileContent;  }
            protected set {  FileContent = value;  }
        }
    }
}
