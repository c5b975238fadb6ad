using System;
using GarbeNix.CarbonFramework;
namespace CarbonComparison
{
	/// <summary>
	/// Defines a pair of properties that are compared with each other.
	/// </summary>
	internal class PropertyComparisonPair : ICarbonPropertyComparisonPair
	{
		/// <summary>
		/// Instantiates a new comparison pair.
		/// </summary>
		/// <param name="leftProperty">The left property during a comparison</param>
		/// <param name="rightProperty">The right property during a comparison</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
		                                                 "CA2204:Literals should be spelled correctly",
		                                                 MessageId = "rightProperty",
		                                                 Justification = "Correct")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
		                                                 "CA2204:Literals should be spelled correctly",
		                                                 MessageId = "leftProperty",
		                                                 Justification = "Correct")]
		public PropertyComparisonPair(ICarbonProperty leftProperty, ICarbonProperty rightProperty)
		{
			if (leftProperty == null &&
			    rightProperty == null)
			{
				throw new InvalidOperationException("leftProperty and rightProperty cannot both be null.");
			}

			RightProperty = rightProperty;
			LeftProperty = leftProperty;
			if (LeftProperty == null)
			{
				State = PairState.RightOnly;
				return;
			}
			if (RightProperty == null)
			{
				State = PairState.LeftOnly;
				return;
			}

			State = LeftProperty.Equals(RightProperty) ? PairState.Equal : PairState.NotEqual;
		}

		/// <summary>
		/// Instantiates a new comparison pair.
		/// </summary>
		/// <param name="leftProperty">The left property during a comparison</param>
		/// <param name="rightProperty">The right property during a comparison</param>
		/// <param name="pairIsEqual">Function to determine if left and right are equal</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
		                                                 "CA2204:Literals should be spelled correctly",
		                                                 MessageId = "leftProperty",
		                                                 Justification = "Correct")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
		                                                 "CA2204:Literals should be spelled correctly",
		                                                 MessageId = "rightProperty",
		                                                 Justification = "Correct")]
		public PropertyComparisonPair(ICarbonProperty leftProperty, ICarbonProperty rightProperty, Func<ICarbonProperty, ICarbonProperty, bool> pairIsEqual)
		{
			if (leftProperty == null &&
			    rightProperty == null)
			{
				throw new InvalidOperationException("leftProperty and rightProperty cannot both be null.");
			}

			RightProperty = rightProperty;
			LeftProperty = leftProperty;
			if (LeftProperty == null)
			{
				State = PairState.RightOnly;
				return;
			}
			if (RightProperty == null)
			{
				State = PairState.LeftOnly;
				return;
			}

			State = pairIsEqual(LeftProperty, RightProperty) ? PairState.Equal : PairState.NotEqual;
		}

		/// <summary>
		/// Gets the left property during a comparison.
		/// </summary>
		public ICarbonProperty LeftProperty { get; private set; }

		/// <summary>
		/// Gets a string containing one "namespace" and the "key".
		/// </summary>
		public string PropertyKey
		{
			get
			{
				return LeftProperty == null ? RightProperty.PropertyKey : LeftProperty.PropertyKey;
			}
		}

		/// <summary>
		/// Gets the right property during a comparison.
		/// </summary>
		public ICarbonProperty RightProperty { get; private set; }

		/// <summary>
		/// Gets the comparison state of the pair.
		/// </summary>
		public PairState State { get; private set; }
	}
}
