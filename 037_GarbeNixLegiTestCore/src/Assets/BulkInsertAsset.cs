using System;
using System.Linq;
using System.Xml.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// Bulk insert asset.
	/// </summary>
	public class BulkInsertAsset : StringAsset
	{
		/// <summary>
		/// Display name of the asset.
		/// </summary>
		internal const string DisplayName = "T-SQL Bulk Insert";

		/// <summary>
		/// Unique type id for the bulk insert asset.
		/// </summary>
		public static readonly Guid UniqueAssetTypeId = new Guid("6E8F1C1F-0D9F-40E5-83DF-2BF38F9DF0A8");

		private const string TableNameVariableName = "tableName";
		private const string FileNameVariableName = "fileName";
		private const string FieldSeparatorVariableName = "fieldSeparator";

		/// <summary>
		/// Initializes a new instance of the <see cref="BulkInsertAsset"/> class.
		/// </summary>
		public BulkInsertAsset()
			: base(DisplayName, UniqueAssetTypeId, CoreAssetGroups.Queries)
		{
			TestCategory = SqlTestCategory.Instance;
			IconGeometry = "M7.4850001,10.706 C7.2870001,10.706 7.1870002,10.835 7.1870002,11.091 L7.1870002,12.503999 C7.1870002,12.76 7.2870001,12.888999 7.4850001,12.888999 7.6860001,12.888999 7.7870001,12.76 7.7870001,12.503999 L7.7870001,11.091 C7.7870001,10.835 7.6860001,10.706 7.4850001,10.706 z M10.472,9.7019995 L11.661,9.7019995 11.661,13.895999 10.472,13.895999 z M7.4850001,9.5979995 C7.9460001,9.5979996 8.3100002,9.7529996 8.579,10.064 8.8470001,10.375 8.9810002,10.8 8.9810002,11.337 L8.9810002,12.258 C8.9810002,12.795 8.8470001,13.22 8.579,13.532 8.3100002,13.845 7.9460001,14 7.4850001,14 7.024,14 6.6600001,13.845 6.3930002,13.532 6.1260001,13.22 5.9920001,12.795 5.9920002,12.258 L5.9920002,11.337 C5.9920001,10.8 6.1260001,10.375 6.3930002,10.064 6.6600001,9.7529996 7.024,9.5979996 7.4850001,9.5979995 z M10.162,5.4689994 C9.9620001,5.4689994 9.8630002,5.5949998 9.8630002,5.8529997 L9.8630002,7.2649996 C9.8630002,7.5209997 9.9620001,7.6489996 10.162,7.6489995 10.36,7.6489996 10.463,7.5209997 10.463,7.2649996 L10.463,5.8529997 C10.463,5.5949998 10.36,5.4689994 10.162,5.4689994 z M5.9950001,4.4639997 L7.184,4.4639997 7.184,8.6579998 5.9950001,8.6579998 z M10.162,4.3589997 C10.622,4.3589997 10.988,4.5139995 11.256,4.8249998 11.524,5.1369996 11.658,5.5609994 11.658,6.0969996 L11.658,7.0189996 C11.658,7.5569997 11.524,7.9789996 11.256,8.2909995 10.988,8.6049996 10.622,8.7609996 10.162,8.7609996 9.7,8.7609996 9.3370001,8.6049996 9.0680001,8.2909995 8.802,7.9789996 8.6690001,7.5569997 8.6690001,7.0189996 L8.6690001,6.0969996 C8.6690001,5.5609994 8.802,5.1369996 9.0680001,4.8249998 9.3370001,4.5139995 9.7,4.3589997 10.162,4.3589997 z M4.7270001,0 C7.3910002,0 9.5170002,1.0359993 9.5170002,2.3569994 L9.5170002,3.0579996 C9.1800001,3.1339993 8.8590002,3.2469997 8.5780001,3.4339995 L8.5780001,3.0699997 4.6010001,3.0699997 4.6010001,4.4959993 C3.3300002,4.4759994 2.187,4.1659994 1.3930001,3.7299995 L1.3920002,6.6669996 1.3920002,10.979 C1.4830003,11.266 2.5650001,11.969 4.599,11.999 L4.599,12.258 C4.5990001,12.671 4.6590002,13.049 4.768,13.395 4.7540001,13.395 4.7420001,13.397 4.7270001,13.397 2.0320001,13.397 0,12.334 0,10.995 L0,2.3569994 C0,1.0229998 2.0990002,0 4.7270001,0 z";
		}

		/// <summary>
		/// Validation routine.
		/// </summary>
		/// <param name="parameterProvider">Parameter provider used during validation.</param>
		/// <returns>Validation result.</returns>
		protected override GarbeNix.Common.Wrappers.IValidationResult Validate(IParameterProvider parameterProvider)
		{
			return ValidationResultFactory.Create(errors =>
			{
				// FieldSeparator is optional and is not validated. Only the table name and file
				// name are required.
				if (string.IsNullOrWhiteSpace(this.TableName))
				{
					errors.Add("No table name entered");
				}

				if (string.IsNullOrWhiteSpace(this.FileName))
				{
					errors.Add("No file name entered");
				}
			});
		}

		/// <summary>
		/// Writes asset metadata information to the element supplied.
		/// </summary>
		/// <param name="element">Element to which the asset metadata should be written.</param>
		protected override void WriteAssetMetadata(XElement element)
		{
			base.WriteAssetMetadata(element);

			// The attribute names below must match those used by ReadAssetMetadata for a saved
			// asset to load back.
			element.Add(this.TableName.ToXAttribute(TableNameVariableName));
			element.Add(this.FileName.ToXAttribute(FileNameVariableName));
			element.Add(this.FieldSeparator.ToXAttribute(FieldSeparatorVariableName));
		}

		/// <summary>
		/// Reads asset metadata information from the element supplied.
		/// </summary>
		/// <param name="element">Element from which the asset metadata is read.</param>
		protected override void ReadAssetMetadata(XElement element)
		{
			base.ReadAssetMetadata(element);

			// Each of the three properties is read independently from its own attribute, paired
			// with the same constant used when writing.
			this.TableName = element.GetChildAttributeValue(TableNameVariableName);
			this.FileName = element.GetChildAttributeValue(FileNameVariableName);
			this.FieldSeparator = element.GetChildAttributeValue(FieldSeparatorVariableName);
		}

		/// <summary>
		/// The object contained by an asset.
		/// </summary>
		public override string Value
		{
			get
			{
				// A whitespace-only separator counts as absent, and the WITH clause is left out.
				// For example, a table of dbo.T and a file of c:\d.csv give BULK INSERT dbo.T FROM
				// 'c:\d.csv'.
				if (!String.IsNullOrWhiteSpace(FieldSeparator))
				{
					// Single quotes in the file name and separator are doubled to fit inside T-SQL
					// string literals. For example, a file name of O'Neil.csv becomes
					// 'O''Neil.csv'. TableName is inserted without quoting or escaping.
					return String.Format(System.Globalization.CultureInfo.InvariantCulture, "BULK INSERT {0} FROM '{1}' WITH (FIELDTERMINATOR = '{2}')", TableName, (FileName ?? string.Empty).Replace("'", "''"), (FieldSeparator ?? string.Empty).Replace("'", "''"));
				}
				else
				{
					return String.Format(System.Globalization.CultureInfo.InvariantCulture, "BULK INSERT {0} FROM '{1}'", this.TableName, (this.FileName ?? string.Empty).Replace("'", "''"));
				}
			}

			// The value is always computed from TableName, FileName and FieldSeparator, so
			// anything assigned here is discarded.
			protected set
			{
				// nothing
			}
		}

		/// <summary>
		/// Name of the table that is being inserted.
		/// </summary>
		public string TableName { get; set; }

		/// <summary>
		/// Name of the file being inserted.
		/// </summary>
		public string FileName { get; set; }

		/// <summary>
		/// Optional string value being used to separate fields or columns.
		/// </summary>
		public string FieldSeparator { get; set; }
	}
}
