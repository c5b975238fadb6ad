/*
 * Returns the name of the property that a lambda such as () => settings.Timeout reads, so callers
 * can name a property by expression instead of by string. Any body other than a direct property
 * access, including method calls and constants, is rejected with ArgumentException.
 */
using System;
using System.Linq.Expressions;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Core.Helper
{
	public static class PropertyHelper
	{
		[SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Required for compiler to understand the expected expression tree.")]
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required.")]
		public static string GetPropertyName<T>(this Expression<Func<T>> property)
		{
			if (property == null)
			{
				throw new ArgumentNullException("property");
			}

			var lambda = property.Body as MemberExpression;
			if (lambda == null)
			{
				throw new ArgumentException("The lambda expression 'property' should point to a valid property");
			}

			// Fields also produce a MemberExpression, so this check is what rejects a lambda like
			// () => someField.
			var propertyInfo = lambda.Member as System.Reflection.PropertyInfo;
			if (propertyInfo == null)
			{
				throw new ArgumentException("The lambda expression 'property' should point to a valid property");
			}

			return propertyInfo.Name;
		}
	}
}
