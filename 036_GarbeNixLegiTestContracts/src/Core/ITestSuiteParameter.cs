/*
 * Declares a named, typed suite parameter whose value is held as a string; revalidation receives
 * the whole parameter list, so a check can compare against other parameters.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteParameter : IXElementSerializable, INotifyPropertyChanged
	{
		string Name { get; set; }
		Type Type { get; set; }
		string Value { get; set; }

		bool IsValid { get; }
		void Revalidate(IList<ITestSuiteParameter> parameters);
		string ValidationErrorMessage { get; }
	}
}
