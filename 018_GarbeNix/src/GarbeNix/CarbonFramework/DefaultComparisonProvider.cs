/*
 * Compares two carbon objects into a comparison pair that holds property pairs and reference
 * pairs, and uses the supplied filter provider to decide which properties take part. String values
 * are first passed through a prepare delegate, which is rebuilt whenever IgnoreLineEndings or
 * TrimSpaces changes. They are then compared with a StringComparison that IgnoreCase switches
 * between ordinal and ordinal-ignore-case. Each property pair uses CompareProperties as its
 * equality check, so both Value and TypeName must match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics.CodeAnalysis;

using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
	#region DefaultComparisonProvider

	public class DefaultComparisonProvider : IComparisonProvider
	{
		private readonly Func<ICarbonObject, IEnumerable<ICarbonObject>> _getValidChildren;
		/// <summary>
		/// Bound to the provider's two-argument ShouldInclude overload and handed to ObjectComparer
		/// as the property filter in Compare.
		/// </summary>
		private readonly Func<ICarbonObject, ICarbonProperty, bool> _compareProperty;

		private bool _ignoreCase;
		private bool _ignoreLineEndings;
		private bool _trimSpaces;
		/// <summary>
		/// Kept in step with _ignoreCase by the IgnoreCase setter; the default is case-sensitive
		/// ordinal.
		/// </summary>
		private StringComparison _comparison = StringComparison.Ordinal;

		private IFilterProvider _filterProvider;

		public DefaultComparisonProvider(Guid providerCompatibilityGroupId)
			: this(new FilterProvider(providerCompatibilityGroupId))
		{ }

		/// <summary>
		/// Initializes a new instance of DefaultComparisonProvider
		/// </summary>
		public DefaultComparisonProvider(IFilterProvider filterProvider)
		{
			// Checked before FilterProvider is stored, because the delegate bindings below need a
			// non-null provider instance.
			if(filterProvider == null)
			{
				throw new ArgumentNullException("filterProvider");
			}

			FilterProvider = filterProvider;

			_getValidChildren = GetValidChildren;
			// The Func type selects the (object, property) overload; the delegate stays bound to
			// this provider instance.
			_compareProperty = FilterProvider.ShouldInclude;
		}

		public IFilterProvider FilterProvider
		{
			get
			{
				return _filterProvider;
			}
			private set
			{
				_filterProvider = value;
			}
		}

		public bool IgnoreCase
		{
			get
			{
				return _ignoreCase;
			}
			set
			{
				_ignoreCase = value;
				// Example: with IgnoreCase true, "Name" and "NAME" compare equal in
				// ValuesAreEqual.
				_comparison = (_ignoreCase) ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
			}
		}

		public bool IgnoreLineEndings
		{
			get
			{
				return _ignoreLineEndings;
			}
			set
			{
				_ignoreLineEndings = value;
				// Rebuilds the delegate from both flags, so the order in which TrimSpaces and
				// IgnoreLineEndings are set does not matter.
				SetValueComparisonPrepareDelegate();
			}
		}
		
		public bool TrimSpaces
		{
			get
			{
				return _trimSpaces;
			}
			set
			{
				_trimSpaces = value;
				SetValueComparisonPrepareDelegate();
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1",
			Justification = "False positive.")]
		public ICarbonComparisonPair Compare(ICarbonObject leftObject, ICarbonObject rightObject)
		{
			// When both sides are null there is nothing to compare and null is returned; when only
			// one side is null, a one-sided pair is returned.
			if(leftObject == null)
			{
				if(rightObject == null)
				{
					return null;
				}
			}

			if(leftObject == null)
			{
				return ObjectComparisonPair.CreateFromRight(rightObject);
			}

			if(rightObject == null)
			{
				return ObjectComparisonPair.CreateFromLeft(leftObject);
			}

			// Properties rejected by _compareProperty are left out, and each remaining pair
			// decides equality through CompareProperties.
			var propertyPairs =
				ObjectComparer.GetPropertyComparisons(leftObject, rightObject, _compareProperty,
					(l, r) => new PropertyComparisonPair(l, r, CompareProperties));

			var referencePairs = ObjectComparer.GetReferenceComparisons(leftObject, rightObject);

			return new ObjectComparisonPair(leftObject, rightObject, propertyPairs, referencePairs);
		}

		public IEnumerable<ICarbonObject> GetValidChildren(ICarbonObject @object)
		{
			// Enumerating the object yields its children; the Where filter uses the
			// single-argument ShouldInclude and runs lazily on each enumeration.
			return @object.Where(FilterProvider.ShouldInclude);
		}

		#region Value comparison

		/// <summary>
		/// Identity until a flag setter runs SetValueComparisonPrepareDelegate.
		/// </summary>
		private Func<string, string> _comparisonValuePrepareDelegate = (s) => s;

		public bool ValuesAreEqual(string left, string right)
		{
			// Example: with TrimSpaces and IgnoreLineEndings on, " a\r\nb " and "a\nb" both
			// prepare to "a\nb" and are equal; two nulls are also equal.
			return string.Equals(_comparisonValuePrepareDelegate(left), _comparisonValuePrepareDelegate(right), _comparison);
		}

		private bool CompareProperties(ICarbonProperty left, ICarbonProperty right)
		{
			return (ValuesAreEqual(left.Value, right.Value)) && (ValuesAreEqual(left.TypeName, right.TypeName));
		}

		private void SetValueComparisonPrepareDelegate()
		{
			_comparisonValuePrepareDelegate = (s) => s;

			if((_trimSpaces) && (_ignoreLineEndings))
			{
				// "\r\n" is replaced before a lone "\r", so "a\r\nb" becomes "a\nb" rather than
				// "a\n\nb".
				_comparisonValuePrepareDelegate = (s) => (s == null) ? null : s.Trim().Replace("\r\n", "\n").Replace("\r", "\n");
			}
			else if(_trimSpaces)
			{
				_comparisonValuePrepareDelegate = (s) => (s == null) ? null : s.Trim();
			}
			else if(_ignoreLineEndings)
			{
				_comparisonValuePrepareDelegate = (s) => (s == null) ? null : s.Replace("\r\n", "\n").Replace("\r", "\n");
			}
		}

		#endregion
	}

	#endregion
}
