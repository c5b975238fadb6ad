using System;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Assets
{
    public class QueryAsset : StringAsset
    {
        internal const string DisplayName = "Query";

        public static readonly Guid UniqueAssetTypeId = new Guid("7B291AFD-E1B2-41B6-975E-B2877E92F378");

        public QueryAsset()
            : base(DisplayName, UniqueAssetTypeId, CoreAssetGroups.Queries)
        {
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry =
                "M13.313,11.998 L14,11.998 14,12.914 13.313,12.914 z M0,11.998 L0.68799991,11.998 0.68799991,12.914 0,12.914 z M7.0000001,11.958 C6.9310003,11.958 6.8649998,11.972 6.8060003,11.998 6.6269999,12.072 6.5019999,12.25 6.5019999,12.456 6.5019999,12.66 6.6269999,12.838 6.8049999,12.914 6.8649998,12.94 6.9310003,12.954 7.0000001,12.954 7.0700002,12.954 7.1350003,12.94 7.1960002,12.914 7.3740001,12.838 7.4990001,12.66 7.4990001,12.456 7.4990001,12.25 7.3740001,12.072 7.1950002,11.998 7.1350003,11.972 7.0700002,11.958" +
                System.Environment.NewLine +
                "7.0000001,11.958 z M3.3290001,1.1219997 L3.3290001,9.5220001 10.671,9.5220001 10.671,4.6480002 7.145,4.6480002 7.145,1.1219997 z M2.2090002,0 L7.7160001,0 11.791,4.0770001 11.791,10.642 7.4590002,10.642 7.4590002,11.122 C7.869,11.266 8.1960002,11.588 8.337,11.998 L12.634,11.998 12.634,12.914 8.3330002,12.914 C8.1420003,13.468 7.6199999,13.87 7.0000001,13.87 6.3800002,13.87 5.8590003,13.468 5.6680003,12.914 L1.3660001,12.914 1.3660001,11.998 5.6640001,11.998 C5.8060003,11.588 6.1310001,11.266 6.5419999,11.122 L6.5419999,10.642 2.2090002,10.642 z";
        }

        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            var result = ValidationResultFactory.Create(errors =>
            {
                // The query is looked up through the parameter provider under this asset's
                // UniqueId for the Value property, and the result of that lookup is what gets
                // validated.
                var providedQuery = parameterProvider.GetTypedParameter(this.UniqueId, () => this.Value);

                if (String.IsNullOrWhiteSpace(providedQuery))
                {
                    errors.Add("No query entered");
                    return;
                }

                // IndexOfAny finds the first CR or LF. A result of -1 means a single-line query
                // and 0 means the text starts with a line break, and both skip the placeholder
                // check.
                var firstLineBreakPosition = providedQuery.IndexOfAny(new[] { '\r', '\n' });

                if (firstLineBreakPosition <= 0)
                    return;

                var firstLine = providedQuery.Substring(0, firstLineBreakPosition);
                if (firstLine.StartsWith("-- TODO", StringComparison.OrdinalIgnoreCase) ||
                    firstLine.StartsWith("// TODO", StringComparison.OrdinalIgnoreCase))
                    errors.Add("Placeholder query needs to be edited");
            });

            return result;
        }

        string _query;

        public string Query
        {
            get { return _query; }
            set { _query = value; }
        }

        /// <summary>
        /// The protected setter lets the StringAsset read methods fill Query without a public way
        /// to set Value.
        /// </summary>
        public override string Value
        {
            get { return Query; }
            protected set { Query = value; }
        }
    }
}
