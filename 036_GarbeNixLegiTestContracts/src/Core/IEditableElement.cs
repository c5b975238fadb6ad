using System.ComponentModel;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Represents a test element which can be edited but is not an asset.
	/// </summary>
	public interface IEditableElement : IInstantiableComponent, IParameterizableObject, ITestObject, INotifyPropertyChanged, INamedComponent
	{
		/// <summary>
		/// Creates an instance of a control intended to edit this instance.
		/// </summary>
		ElementEditor CreateUserEditorControl();

		/// <summary>
		/// Options that provide creation parameters to this instance.
		/// </summary>
		IOptionGroup CreationParameters { get; }

		/// <summary>
		/// Validate at run-time whether this instance has all its components.
		/// </summary>
		IValidationResult ValidateEnteredParameters(IParameterProvider parameterProvider);
	}
}
