/*
 * Holds a data generation solution as a test asset, keeping it both as a live object and as its
 * XML form. The Solution property and the Value property stay in step: setting the solution stores
 * its XML at once, and reading the solution parses the XML lazily the first time. Before content
 * is written, the current solution is serialized again, so edits made to the object after it was
 * assigned reach the stream. When a test is generated, the stored XML is turned back into a
 * solution object by a call emitted into the test code.
 */
using System.IO;
using System.Xml.Linq;
using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.Common;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.DataGeneration.Models;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// A test asset for DataGenerationSolution
	/// </summary>
	public class DataGenerationSolutionAsset : XElementAsset
	{
		/// <summary>
		/// Display name of this asset type
		/// </summary>
		internal const string AssetTypeDisplayName = "Data Generation Solution";

		/// <summary>
		/// Constructor for DataGenerationSolutionAsset
		/// </summary>
		public DataGenerationSolutionAsset()
			: base("Data Generation Solution", UniqueAssetTypeId, CoreAssetGroups.DataGenerationSolutions)
		{
			// The category and icon are fixed for every instance at construction, whatever
			// solution the asset later holds.
			TestCategory = DataManagementTestCategory.Instance;
			IconGeometry = "M3.1930002,11.205 C3.041,11.205 2.932,11.281 2.8650001,11.433 2.7980002,11.588 2.7630001,11.871 2.7630001,12.287 2.7630001,12.705 2.8010002,12.992 2.8740002,13.146 2.949,13.299 3.0560001,13.377 3.198,13.377 3.2890001,13.377 3.37,13.344 3.438,13.279 3.5060001,13.213 3.557,13.109 3.5880001,12.969 3.6210001,12.828 3.6370002,12.609 3.6370002,12.31 3.6370002,11.875 3.6,11.58 3.5260001,11.43 3.452,11.279 3.3410002,11.205 3.1930002,11.205 z M2.0861626E-07,10.877 L0.56500002,10.877 C0.43400006,11.263 0.36600008,11.709 0.36099999,12.225 L2.0861626E-07,12.225 z M3.2240001,10.596 C3.4460002,10.596 3.6270002,10.623 3.7700001,10.678 3.912,10.732 4.0289999,10.803 4.1180001,10.891 4.2080003,10.978 4.2789999,11.07 4.33,11.168 4.382,11.264 4.4229999,11.377 4.4540001,11.506 4.5170003,11.75 4.5460001,12.008 4.5460001,12.273 4.5460001,12.871 4.4470001,13.308 4.2430001,13.584 4.041,13.861 3.6940001,14 3.2000001,14 2.9230002,14 2.699,13.955 2.5290001,13.869 2.3570002,13.779 2.2160002,13.65 2.1070002,13.48 2.0290001,13.357 1.966,13.191 1.9220001,12.982 1.8780001,12.771 1.8570001,12.539 1.8570001,12.285 1.8570001,11.658 1.9690001,11.221 2.195,10.971 2.419,10.721 2.7630001,10.596 3.2240001,10.596 z M5.0479999,6.6079998 C4.8969999,6.6079999 4.7880002,6.6849999 4.7199999,6.8379999 4.653,6.9919999 4.619,7.2759999 4.619,7.6909999 4.619,8.1109998 4.6560002,8.3959999 4.7300001,8.5489998 4.8049999,8.7029998 4.9109999,8.78 5.0530001,8.78 5.1450001,8.78 5.2259999,8.7479999 5.2940002,8.6819999 5.3620001,8.6169999 5.4130002,8.5139999 5.4439998,8.3729999 5.4759999,8.2319999 5.4930001,8.0129999 5.4930001,7.7149999 5.4930001,7.2779999 5.4559999,6.9839998 5.3810001,6.8339999 5.3080002,6.6839999 5.1970001,6.6079999 5.0479999,6.6079998 z M1.13,6.0279999 L1.8869999,6.0279999 1.8869999,9.3769999 0.96200009,9.3769999 0.96200009,7.1819999 C0.81200006,7.2959999 0.66700008,7.3879999 0.52699991,7.4579999 0.38700007,7.5289999 0.21100007,7.5959998 0,7.6599998 L0,6.9099998 C0.31100007,6.8099999 0.5540001,6.6899999 0.72600003,6.5489998 0.89800008,6.4079999 1.0330001,6.2349999 1.13,6.0279999 z M5.0790001,5.9999998 C5.3020001,5.9999999 5.4829999,6.0259999 5.626,6.0819998 5.7670003,6.1359999 5.8839999,6.2079999 5.9730001,6.2949999 6.0619999,6.3819999 6.1339999,6.4749999 6.185,6.5709999 6.2370001,6.6679999 6.278,6.7799999 6.31,6.9089997 6.3709999,7.1549999 6.402,7.4109999 6.402,7.677 6.402,8.2749999 6.3010002,8.7119999 6.0980001,8.9889998 5.896,9.2659998 5.5489999,9.4039998 5.0549999,9.4039998 4.778,9.4039998 4.5549999,9.3599999 4.3839999,9.2719998 4.2129999,9.1829998 4.0720001,9.0539999 3.9630001,8.8839998 3.8850001,8.7619998 3.8220001,8.5949998 3.7780002,8.3859999 3.734,8.175 3.7130001,7.9429998 3.7130001,7.6889999 3.7130001,7.0629998 3.824,6.6249999 4.0510002,6.3739998 4.2760001,6.1249999 4.6180001,5.9999999 5.0790001,5.9999998 z M0,0 L14,0 14,12.225 6.0430003,12.225 C6.04,11.917 6.0040003,11.623 5.948,11.347 L13.125,11.347 13.125,3.3179998 0.87500002,3.3179998 0.87500002,4.5239999 0.19000018,4.5219997 0,4.9249998 z";
		}

		/// <summary>
		/// See <see cref="IInstantiableComponent.RuntimeType"/>
		/// </summary>
		public override Type RuntimeType
		{
			// Reports the interface type, while the emitted code builds the concrete
			// DataGenerationSolution through its conversion method.
			get { return typeof(IDataGenerationSolution); }
		}

		/// <summary>
		/// Validates that a solution is selected
		/// </summary>
		protected override IValidationResult Validate(IParameterProvider parameterProvider)
		{
			return Helper.ValidationResultFactory.Create(errors =>
			{
				// Reading Solution here may parse Value, so an asset with XML but no cached object
				// still passes.
				if (Solution == null)
					errors.Add("No solution selected");
			});
		}

		/// <summary>
		/// Converts the stored XML into a data generation solution in the emitted code
		/// </summary>
		protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
		{
			// The base expression is passed as the only argument, so the generated test builds the
			// solution object straight from it.
			CodeExpression baseConversion = base.ConvertFromStorageType(storageRetriever);
			//Convert to expression directly creates data object. No need for create.
			return new CodeMethodInvokeExpression(
				new CodeTypeReferenceExpression(typeof(DataGenerationSolution)),
				"ConvertFromXElement",
				new[] { baseConversion });
		}

		/// <summary>
		/// See <see cref="ITestAsset.UniqueTypeId"/>
		/// </summary>
		public static readonly Guid UniqueAssetTypeId = new Guid("6DF9C2DA-7532-420C-B4AF-90C35223F3B0");

		/// <summary>
		/// Cached object form of the solution; it is null until assigned or until Solution is first
		/// read while Value holds XML.
		/// </summary>
		IDataGenerationSolution _solution;

		/// <summary>
		/// See <see cref="ITestAsset.WriteContent"/>.
		/// </summary>
		protected override void WriteAssetContent(Stream stream)
		{
			// Synchronize value with the solution while content is being written
			if (_solution != null)
				Value = _solution.ToXElement();
			// Runs after Value is refreshed so the base writer sees the latest XML rather than
			// what was captured when Solution was last set.
			base.WriteAssetContent(stream);
		}

		/// <summary>
		/// Gets and sets the Solution Property.
		/// </summary>
		public IDataGenerationSolution Solution
		{
			get
			{
				// Parsing happens once while _solution is null and Value is not; if Value is null,
				// nothing is cached and each read checks again.
				return _solution ?? (_solution = Value == null ? null : DataGenerationSolution.ConvertFromXElement(Value));
			}
			set
			{
				_solution = value;
				// Serializing at assignment keeps Value usable by code that reads the XML before
				// any write, and clearing to null removes both forms together.
				Value = value == null ? null : value.ToXElement();
			}
		}

		/// <summary>
		/// Backing store for the XML form, filled by the Solution setter or by the protected Value
		/// setter.
		/// </summary>
		XElement _value;

		/// <summary>
		/// See <see cref="XElementAsset.Value"/>
		/// </summary>
		public override XElement Value
		{
			get { return _value; }
			// The setter is protected, so outside callers change the stored XML only through
			// Solution.
			protected set { _value = value; }
		}

		/// <summary>
		/// See <see cref="IParameterizableObject.ParameterizablePropertyNames"/>.
		/// </summary>
		public override IEnumerable<string> ParameterizablePropertyNames
		{
			get
			{
				// No names are yielded, so none of this asset's properties can be parameterized.
				yield break;
			}
		}
	}
}
