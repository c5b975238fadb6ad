using System.Collections.ObjectModel;
using GalaSoft.MvvmLight.Command;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Quick fixes of one FixTypeName, applied together.
	/// </summary>
	public interface IQuickFixGroup
	{
		string FixTypeName { get; }
		ObservableCollection<IQuickFix> QuickFixes { get; }
		string ItemText { get; }

		/// <summary>
		/// Gets the command that applies the fixes.
		/// </summary>
		RelayCommand ApplyFixesCommand { get; }

		/// <summary>
		/// Applies every fix in QuickFixes.
		/// </summary>
		void ApplyFixes();
	}
}
