/*
 * Declares an editable key-value pair that validates itself and exposes a validation message.
 */
using System.ComponentModel;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteCustomKey : INotifyPropertyChanged
	{
		string Key { get; set; }
		string Value { get; set; }

		bool IsValid { get; }
		string ValidationMessage { get; }

		void Validate();
	}
}
