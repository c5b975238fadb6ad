using System;
using System.Windows.Input;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// A detected issue with either a runnable fix or only a suggestion, as IsFix tells.
	/// </summary>
	public interface IQuickFix
	{
		string FixTypeName { get; }
		string IssueDescription { get; }
		string ActionDescription { get; }

		/// <summary>
		/// True if the issue has a corrective action Command that can be called, otherwise this is a suggestion.
		/// </summary>
		bool IsFix { get; }

		/// <summary>
		/// Short heading shown for the issue.
		/// </summary>
		string IssueHeader { get; }

		/// <summary>
		/// Command bound in the UI to run the fix.
		/// </summary>
		ICommand Command { get; }

		/// <summary>
		/// The action that launches the corrective action. Only normally handled by <see cref="IQuickFixGroup"/>.
		/// </summary>
		Action ApplyFixAction { get; }
	}
}
