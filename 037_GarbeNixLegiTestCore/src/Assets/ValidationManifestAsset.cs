/*
 * Stores a ValidationManifest as a binary test asset in the data-management category. Its metadata
 * carries only the grid provider element id, written as a GridProvider element with an Id
 * attribute and read back from that same shape. The content is a byte array: WriteValue serializes
 * the manifest through ArraySerializer, and ReadValue rebuilds it with
 * ValidationManifest.Deserialize. ConvertFromStorageType emits code that makes the same
 * Deserialize call on the stored value at runtime. Validation first loads content from the owning
 * collection when needed. It then checks that a manifest exists and defines something to validate.
 */
namespace GarbeNix.LegiTest.Core.Assets
{
    using System;
    using System.Collections.Generic;
    using System.CodeDom;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using Contracts.Core;
    using DataComparison.Comparison;
    using DataComparison.Validation;
    using Helper;
    using GarbeNix.Common.Wrappers;
    using XElementExtensions = GarbeNix.Common.Helper.XElementExtensions;
    using XAttributeParsers = GarbeNix.Common.Helper.XAttributeParsers;
    using Properties;

    /// <summary>
    /// Defines an asset that represents a validation manifest.
    /// </summary>
    public class ValidationManifestAsset : BinaryAsset
    {
        private const string CAssetName = "Validation Manifest";
        private const string CGridProvider = "GridProvider";
        private const string CId = "Id";

        public static readonly Guid UniqueAssetTypeId = new Guid("0ffd210d-bc37-4822-aeef-3430a64bd0f1");

        public ValidationManifestAsset()
            : base(CAssetName, UniqueAssetTypeId, CoreAssetGroups.ValidationManifests)
        {
            TestCategory = Categories.DataManagementTestCategory.Instance;
            IconGeometry = "M71.761998,89.874001 L71.761998,106.368 57.09,104.549 z M31.93,86.173 L27.915001,95.299001 C28.132999,95.468 28.351999,95.645 28.569,95.830001 28.625999,95.879001 28.681,95.928 28.737,95.978002 28.989,96.198 29.238001,96.424001 29.476,96.659 29.712,96.899001 29.939001,97.149001 30.159,97.403001 30.207001,97.456 30.253,97.508 30.299,97.564001 30.483999,97.781001 30.659,98.000001 30.829,98.218 L40.358,95.066 C38.870001,94.314001 37.318001,93.23 35.746,91.658 33.877001,89.790001 32.683001,87.920001 31.93,86.173 z M63.608,50.496002 L35.055,79.073001 C35.055,79.073001 34.646,83.675001 39.228001,88.177001 43.809,92.678 48.314,92.432001 48.314,92.432 L76.971001,63.77 C75.177999,63.016001 72.919001,61.705 70.362999,59.391001 70.308001,59.341 70.249001,59.289001 70.194,59.237001 69.835,58.908001 69.474,58.566 69.102999,58.197001 68.727,57.819 68.378,57.448002 68.041,57.081001 67.977,57.010002 67.91,56.937 67.846001,56.865002 67.521,56.505001 67.214,56.149002 66.927999,55.799999 66.899,55.764999 66.873,55.732002 66.845999,55.695999 66.554,55.336002 66.278,54.983002 66.025002,54.636002 66.02,54.626999 66.013,54.619999 66.007,54.611 65.737,54.240002 65.489,53.880001 65.257,53.528 65.255,53.522999 65.251,53.517002 65.248,53.512001 64.527,52.408001 63.999,51.396999 63.608,50.496002 z M71.449,37.371002 C74.552999,37.371002 78.521999,39.631001 82.625999,43.733002 85.52,46.629002 87.683001,49.52 88.879,52.095001 90.256001,55.059002 90.230999,57.473999 88.811001,58.893 L50.971001,96.74 16.945999,107.999 30.917999,76.244 68.643001,38.492001 C69.426001,37.706001 70.266,37.371002 71.449,37.371002 z M71.763001,0 L71.763001,27.532001 C71.657001,27.529999 71.553,27.521999 71.449,27.521999 68.023,27.521999 64.929,28.674 62.437,30.838001 L62.437,10.236 9.3209991,15.132004 9.3209991,34.283001 60.094999,33.112999 49.563,43.652 9.3209991,43.950001 9.3209991,60.849001 31.519001,61.708 22.646999,70.588001 22.396999,71.157001 9.3209991,70.450001 9.3209991,89.260001 14.167,89.86 10.261002,98.738998 0,97.466001 0,6.6360016 z";
            // Guid.Empty stands for no grid provider chosen, and it stays that way when the
            // metadata that is read has no GridProvider element.
            GridProviderElementId = Guid.Empty;
            // Starts with an empty manifest so that Validate and WriteValue have an object before
            // any content is read; ReadValue later replaces it.
            Manifest = new ValidationManifest();
        }

        /// <summary>
        /// Gets or sets the grid provider element Id.
        /// </summary>
        public Guid GridProviderElementId
        {
            get; set;
        }
        
        /// <summary>
        /// Can be set to null; WriteValue then returns null instead of bytes, and Validate reports
        /// the manifest as not defined.
        /// </summary>
        public ValidationManifest Manifest { get; set; }

        /// <summary>
        /// Gets the type of the validation manifest asset at runtime.
        /// </summary>
        public override Type RuntimeType
        {
            get { return typeof(ValidationManifest); }
        }

        /// <summary>
        /// Extracts asset-specific metadata from the specified metadata XML element.
        /// </summary>
        /// <param name="element"> The metadata element. </param>
        /// <exception cref="T:System.ArgumentNullException">
        /// The value of <paramref name="element"/> is <see langword="null"/>.
        /// </exception>
        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            var connectorIdElement = element.Element(CGridProvider);
            // A missing GridProvider element is not an error: the method returns and
            // GridProviderElementId keeps its current value.
            if (connectorIdElement == null)
                return;
            // The Guid parser's callback assigns the parsed Id attribute of the GridProvider
            // element to GridProviderElementId.
            XElementExtensions.ParseChildAttribute(connectorIdElement, CId, XAttributeParsers.Guid(x => GridProviderElementId = x));      
        }

        /// <summary>
        /// Updates the provided XML element with the asset-specific metadata of this asset.
        /// </summary>
        /// <param name="element"> The metadata element. </param>
        /// <exception cref="T:System.ArgumentNullException">
        /// The value of <paramref name="element"/> is <see langword="null"/>.
        /// </exception>
        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            // Uses the same element and attribute names that ReadAssetMetadata looks up, so an id
            // written here can be found there.
            element.Add(new XElement(CGridProvider, new XAttribute(CId, GridProviderElementId)));
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // No property of this asset is parameterizable, so callers get an empty sequence.
                yield break;
            }
        }

        /// <summary>
        /// Content is loaded lazily, so it is read from the owning collection before checking;
        /// otherwise the check would run against whatever Manifest holds now, such as the empty one
        /// from the constructor. An asset with no owning collection is checked as it is.
        /// </summary>
        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            // Read the content for this asset from the
            // container if it hasn't been done yet.
            if (OwningCollection != null 
                && !IsContentLoaded)
                OwningCollection.ReadContentFor(this);

            // The lambda reports problems by adding messages to the errors collection it is given.
            return ValidationResultFactory.Create(errors =>
            {
                if (Manifest == null)
                {
                    errors.Add(Strings.ValidationManifestAsset_Validate_Manifest_not_defined);
                    // Returning here skips the column checks, which would otherwise dereference a
                    // null manifest, so a missing manifest yields just this one message.
                    return;
                }

                // A manifest passes if it has at least one aggregate column, at least one
                // validation column, or requires an empty set. For example, no columns with
                // EmptySetRequired true passes, while no columns with EmptySetRequired false adds
                // the no-columns message.
                if (!Manifest.AggregateValidationColumns.Any() &&
                    !Manifest.ValidationColumns.Any() &&
                    !Manifest.EmptySetRequired)
                    errors.Add(Strings.ValidationManifestAsset_Validate_No_validation_columns_defined);
            });
        }

        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            // Emits code of the form ValidationManifest.Deserialize(storageRetriever), so the
            // generated runtime rebuilds the manifest from the stored bytes the same way ReadValue
            // does.
            return new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(typeof(ValidationManifest)),
                "Deserialize", storageRetriever);
        }

        protected override byte[] WriteValue()
        {
            // With no manifest nothing is serialized, and null is returned as the stored value.
            if (Manifest == null)
                return null;
            // ArraySerializer supplies the writer, and the lambda has the manifest serialize
            // itself into it; the resulting array is what ReadValue and the generated Deserialize
            // call read.
            return ArraySerializer.WriteToByteArray(Manifest, (m, writer) => m.Serialize(writer));
        }

        protected override void ReadValue(byte[] array)
        {
            // Replaces the current manifest, including the empty one set by the constructor, with
            // the one deserialized from the stored bytes.
            Manifest = ValidationManifest.Deserialize(array);
        }
    }
}
