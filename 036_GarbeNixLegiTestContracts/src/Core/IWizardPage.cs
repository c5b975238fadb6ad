/*
 * Declares a wizard page with a name, description and active flag; the generic form adds a
 * covariant Step value.
 */
using System.ComponentModel;
using System.Windows.Controls;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface IWizardPage : INotifyPropertyChanged
	{
		string Name { get; }
		string Description { get; }
		bool IsActive { get; set; }
	}

	public interface IWizardPage<out T> : IWizardPage
	{
		T Step { get; }
	}
}
