using System;
using GarbeNix.CarbonFramework;

namespace CarbonComparison
{
  internal class CarbonReferenceComparisonPair
    :
      ICarbonReferenceComparisonPair
  {
    private ICarbonObjectReference _leftReference;
    private ICarbonObjectReference _rightReference;

    /// <summary>
    /// Initializes a new instance of the ReferenceComparisonPair class.
    /// </summary>
    /// <param name="leftReference">The comparisonned reference on the left.</param>
    /// <param name="rightReference">The comparisonned reference on the right.</param>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
      "CA2204:Literals should be spelled correctly", MessageId = "rightReference",
      Justification = "Is correct.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming",
      "CA2204:Literals should be spelled correctly", MessageId = "leftReference",
      Justification = "Is correct.")]
    public CarbonReferenceComparisonPair
      (ICarbonObjectReference leftReference, ICarbonObjectReference rightReference)
    {
      // At least one side must be present; ReferenceKey relies on this to fall back to the right
      // reference.
      if (leftReference == null && rightReference == null)
        throw new InvalidOperationException
          ("leftReference and rightReference cannot both be null.");
      // Equality of the two references alone decides Equal versus NotEqual, through the
      // reference's own Equals.
      RightReference = rightReference;
      LeftReference = leftReference;

      if (leftReference == null)
        State = PairState.RightOnly;
      else if (rightReference == null)
        State = PairState.LeftOnly;
      else State = leftReference.Equals(rightReference)
        ? PairState.Equal : PairState.NotEqual;
    }

    /// <summary>
    /// Gets the comparisonned reference on the left.
    /// </summary>
    public ICarbonObjectReference LeftReference
    {
      get { return _leftReference; }
      private set { _leftReference = value; }
    }

    /// <summary>
    /// Gets the key value this reference
    /// is for.
    /// </summary>
    public string ReferenceKey
    {
      get
      {
        // The left key is preferred. Both keys are expected to match when both sides exist, but
        // this is not checked.
        if (LeftReference == null) return RightReference.ReferenceKey;
        return LeftReference.ReferenceKey;
      }
    }

    /// <summary>
    /// Gets the comparisonned reference on the right.
    /// </summary>
    public ICarbonObjectReference RightReference
    {
      get { return _rightReference; }
      private set { _rightReference = value; }
    }

    /// <summary>
    /// Gets the state of the comparison.
    /// </summary>
    public PairState State { get; private set; }
  }
}
