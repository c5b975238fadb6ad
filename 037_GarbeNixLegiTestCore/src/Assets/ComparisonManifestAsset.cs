using System;
using System.Collections.Generic;
using System.CodeDom;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using App.Validation;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Messages;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	///     An asset that contains a <see cref="ComparisonManifest" />.
	/// </summary>
	public class ComparisonManifestAsset : BinaryAsset
	{
		internal const string AssetDisplayName = "Comparison Manifest";
		public static readonly Guid UniqueAssetTypeId = new Guid(@"2571B779-E5F0-48A9-9600-CDF3F4C47803");

		private const string LeftColumnsElementName = @"LeftColumns";
		private const string RightColumnsElementName = @"RightColumns";
		private const string LeftGridProviderElementName = @"leftGridProvider";
		private const string RightGridProviderElementName = @"rightGridProvider";

		/// <summary>
		/// The lists are readonly and only exposed by reference, so callers change their contents
		/// in place; ReadAssetMetadata refills the same instances.
		/// </summary>
		private readonly IList<GridColumn> leftColumns;
		private readonly IList<GridColumn> rightColumns;
		private ComparisonManifest manifest;

		/// <summary>
		///     Constructs an empty asset.
		/// </summary>
		public ComparisonManifestAsset() : base(AssetDisplayName, UniqueAssetTypeId, CoreAssetGroups.ComparisonManifests)
		{
			// Lists start empty, so a new asset fails validation for missing columns until both
			// sides are filled.
			leftColumns = new List<GridColumn>();
			rightColumns = new List<GridColumn>();
			// A fresh manifest has no key or comparison mappings, so it still fails validation
			// until mappings are added.
			Manifest = new ComparisonManifest();
			TestCategory = DataManagementTestCategory.Instance;
			IconGeometry =
				"M0.77999991,9.2720003 L0.77999991,11.748 5.2199998,12.613 5.2199998,9.6499996 z M6.0310001,5.2199998 C5.8179998,5.2199998 5.6170001,5.302 5.4660001,5.4549999 5.1529999,5.7659998 5.152,6.2740002 5.4640002,6.586 5.6160002,6.7389998 5.8179998,6.822 6.0310001,6.822 6.2459998,6.822 6.4489999,6.7379999 6.599,6.5879998 6.75,6.4359999 6.8330002,6.2350001 6.8330002,6.02 6.8330002,5.8070002 6.75,5.6059999 6.5970001,5.4530001 6.448,5.303 6.2480001,5.2189999 6.0310001,5.2199998 z M6.0257502,3.6429999 C6.6345,3.64275 7.2434998,3.875 7.7080002,4.3400002 8.4379997,5.0710001 8.585,6.152 8.1689997,7.0349998 8.2189999,7.0630002 8.2360001,7.0809999 8.2600002,7.1040001 8.2709999,7.1160002 9.8500004,8.6940002 10.187,9.033 10.456,9.302 10.378,9.7880001 10.091,10.078 L10.087,10.081 C9.7989998,10.368 9.3140001,10.448 9.1079998,10.241 8.717,9.8500004 7.1700001,8.3009996 7.1149998,8.2480001 7.0929999,8.2259998 7.0749998,8.21 7.0500002,8.1610003 6.165,8.5830002 5.0760002,8.4379997 4.3449998,7.7049999 3.415,6.7750001 3.4159999,5.2690001 4.3449998,4.3410001 4.8084998,3.8759999 5.4169998,3.64325 6.0257502,3.6429999 z M14,0 L14,14 8,12.828 8,10.9 8.2229996,11.123 C8.3800001,11.281 8.5690002,11.403 8.7790003,11.485 L8.7790003,11.748 13.221,12.613 13.221,9.6499996 11.603,9.5129995 C11.614,9.0109997 11.44,8.5179996 11.073,8.1520004 L11.069,8.1479998 13.221,8.2790003 13.221,5.7329998 9.6359997,5.7740002 C9.6059999,5.329 9.474,4.9000001 9.2849998,4.494 L13.221,4.3509998 13.221,1.3469999 8.7790003,1.9920001 8.7790003,3.6960001 C8.7139997,3.618 8.6660004,3.529 8.5930004,3.457 8.4099998,3.2739999 8.2110004,3.118 8,2.98 L8,0.87400007 z M6,0 L6,2.395 C5.7329998,2.3970001 5.474,2.4330001 5.2199998,2.49 L5.2199998,1.346 0.77999991,1.9909999 0.77999991,4.5120001 2.7750001,4.4400001 C2.5739999,4.8520002 2.4549999,5.2989998 2.4219999,5.7649999 L0.77999991,5.7839999 0.77999991,8.0089998 3.0999999,8.1499996 C3.211,8.3009996 3.3239999,8.4519997 3.46,8.5880003 4.1370001,9.2650003 5.039,9.6400003 6,9.6440001 L6,14 0,12.828 0,0.87400007 z";
		}

		/// <summary>
		///     The left columns for this comparison.
		/// </summary>
		public IList<GridColumn> LeftColumns
		{
			get { return leftColumns; }
		}

		/// <summary>
		///     The right columns for this comparison.
		/// </summary>
		public IList<GridColumn> RightColumns
		{
			get { return rightColumns; }
		}

		/// <summary>
		///     The element ID of the grid provider that acts as a source for the dynamic column lists.
		/// </summary>
		public Guid LeftGridProviderElementId { get; set; }

		/// <summary>
		///     The element ID of the grid provider that acts as a source for the dynamic column lists.
		/// </summary>
		public Guid RightGridProviderElementId { get; set; }

		/// <summary>
		///     The actual manifest contained in this asset.
		/// </summary>
		public ComparisonManifest Manifest
		{
			get { return manifest; }
			set { manifest = value; }
		}

		/// <summary>
		///     The run time type for this asset; <see cref="ComparisonManifest" />.
		/// </summary>
		public override Type RuntimeType
		{
			get { return typeof (ComparisonManifest); }
		}

		/// <summary>
		///     Validates this asset.
		/// </summary>
		/// <param name="parameterProvider">The parameter provider applicable to a potential executing context.</param>
		/// <returns>
		///     The validation result.
		/// </returns>
		protected override IValidationResult Validate(IParameterProvider parameterProvider)
		{
			// Content may not have been read yet when validation runs; loading it first keeps the
			// column lists and manifest from reading as empty and producing false errors.
			if (OwningCollection != null && !IsContentLoaded)
			{
				OwningCollection.ReadContentFor(this);
			}

			// The quick fix is added whether or not any error is found, so it is offered on every
			// validation pass and is never removed here.
			QuickFixes.Add(new QuickFix(@"ComparisonManifestAsset.Edit",
				Strings.ComparisonManifestAsset_Validate_Edit_this_comparison_in_the_interactive_editor,
				EditInInteractiveComparison));

			return ValidationResultFactory.Create(errors =>
			{
				// Column lists are checked separately from the manifest, so an asset with no
				// columns and no manifest reports three errors: left, right and manifest.
				if (!LeftColumns.Any())
				{
					errors.Add(Strings.ComparisonManifestAsset_Validate_No_left_columns_available);
				}

				if (!RightColumns.Any())
				{
					errors.Add(Strings.ComparisonManifestAsset_Validate_No_right_columns_available);
				}

				if (Manifest == null)
				{
					errors.Add(Strings.ComparisonManifestAsset_Validate_Manifest_not_yet_created);
				}
				else
				{
					// Key mappings are only checked when a manifest exists; a null manifest
					// reports a single error instead of three.
					if (!Manifest.KeyColumnMappings.Any())
					{
						errors.Add(Strings.ComparisonManifestAsset_Validate_No_key_column_mappings_defined);
					}

					// Either plain or aggregate comparisons are enough; an error is raised only
					// when both lists are empty.
					if (!Manifest.ComparisonColumnMappings.Any() && !Manifest.AggregateComparisonColumnMappings.Any())
					{
						errors.Add(Strings.ComparisonManifestAsset_Validate_No_comparisons_or_aggregate_comparisons_defined);
					}
				}
			});
		}

		private void EditInInteractiveComparison()
		{
			// Selections are set to null before opening the wizard, so the designer holds no stale
			// selection while this asset is modified.
			TestSuiteMessenger.SendDesignerMessage(this, new SetDesignerSelectionsMessage(null, null));
			InteractiveComparisonWizard.Modify(this);
		}

		/// <summary>
		///     Converts the storage traits of the parameter's type into that of the return value's type.
		/// </summary>
		/// <remarks>
		///     Example:  If the stored value is an integer, but the parameter type is DateTime, the retriever will be an integer,
		///     and this method needs to return a date time from the code, which should be some manner of Convert method in the type
		///     of the OutputType.
		/// </remarks>
		/// <param name="storageRetriever">An expression that retrieves the stored type for this asset.</param>
		/// <returns>An expression that is of this asset's runtime type.</returns>
		protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
		{
			// Generated code calls the static ComparisonManifest.Deserialize on the stored value,
			// the same method ReadValue uses, so design time and run time read the bytes alike.
			return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof (ComparisonManifest)),
				@"Deserialize", storageRetriever);
		}

		/// <summary>
		///     Serializes the contained manifest into a byte array, or returns null if there is no manifest.
		/// </summary>
		protected override byte[] WriteValue()
		{
			// A null manifest is stored as a null array rather than an empty one.
			return Manifest == null
				? null
				: ArraySerializer.WriteToByteArray(Manifest, (x, w) => x.Serialize(w));
		}

		/// <summary>
		///     Implementers should read the stored value in an implementation specific manner and create a complete representation
		///     in managed space of the value stored.
		/// </summary>
		protected override void ReadValue(byte[] array)
		{
			// The manifest is replaced outright; nothing from the previous manifest is kept.
			Manifest = ComparisonManifest.Deserialize(array);
		}

		/// <summary>
		///     Derived classes may use this time to write various details onto the element.
		/// </summary>
		/// <param name="element">The element for this asset.</param>
		protected override void WriteAssetMetadata(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException(@"element");
			}

			// The column lists and grid provider ids are stored as metadata next to the binary
			// value, so they survive even when no manifest is written.
			element.Add(LeftColumns.ToXElement(LeftColumnsElementName));
			element.Add(RightColumns.ToXElement(RightColumnsElementName));
			// Both ids are written as attributes even when they are Guid.Empty.
			element.Add(LeftGridProviderElementId.ToXAttribute(LeftGridProviderElementName));
			element.Add(RightGridProviderElementId.ToXAttribute(RightGridProviderElementName));
		}

		/// <summary>
		///     Derived classes may use this time to read various details off of the element.
		/// </summary>
		/// <param name="element">The element for this asset.</param>
		protected override void ReadAssetMetadata(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException(@"element");
			}

			// Lists are cleared first because DeserializeChildElements adds into them; reading
			// twice without clearing would duplicate every column.
			leftColumns.Clear();
			rightColumns.Clear();

			element.DeserializeChildElements(LeftColumnsElementName, leftColumns);
			element.DeserializeChildElements(RightColumnsElementName, rightColumns);

			// The provider ids are only assigned from the parser callback, so if an attribute does
			// not parse, the property keeps its current value.
			element.ParseChildAttribute(LeftGridProviderElementName,
				XAttributeParsers.Guid(x => LeftGridProviderElementId = x));
			element.ParseChildAttribute(RightGridProviderElementName,
				XAttributeParsers.Guid(x => RightGridProviderElementId = x));
		}

        /// <summary>
        ///     The set of property names that are parameterizable
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            // No property of this asset can be parameterized; the sequence is always empty.
            get { yield break; }
        }
	}
}
