/*
 * Declares a link from a named parameter to one property, given by name, of the element with a
 * given Guid. Revalidation receives the suite, all parameters and all mappings, and its result is
 * read through IsValid and ValidationErrorMessage.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteParameterMapping : IXElementSerializable, INotifyPropertyChanged
	{
		string ParameterName { get; set; }

		Guid TargetElementId { get; set; }

		string TargetPropertyName { get; set; }

		void Revalidate(ITestSuite suite, IList<ITestSuiteParameter> parameters, IList<ITestSuiteParameterMapping> parameterMappings);
		string ValidationErrorMessage { get; }

		bool IsValid { get; }
	}
}
