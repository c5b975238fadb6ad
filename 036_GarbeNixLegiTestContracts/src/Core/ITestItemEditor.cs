/*
 * Declares an editor that takes one item and reports the commit outcome through a callback taking
 * a bool.
 */
using System;
using System.Windows.Controls;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestItemEditor
	{
		void SetEditableItem(IInstantiableComponent item);
		void Commit(Action<bool> onComplete);
	}
}
