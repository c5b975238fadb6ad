/*
 * Declares the base contract for objects in the test tree: change notification, a parent link, a
 * category, an object type, enabled, validity, usage and parameter flags, and observable lists of
 * validation errors and quick fixes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestObject : INotifyPropertyChanged, INamedComponent
	{
		void SetDirty();
		/// <summary>
		/// Takes a Guid-to-Guid dictionary, the same type passed to ITestAsset.CopyTo.
		/// </summary>
		void ChangeUniqueId(IDictionary<Guid, Guid> mappingDictionary);

		bool IsEnabled { get; set; }
		bool IsValid { get; }
		bool IsUnused { get; set; }
		bool IsParameterized { get; set; }
		bool IsInvalidOrUnused { get; }
		string IconGeometry { get; }

		ITestObject Parent { get; set; }

		ITestCategory TestCategory { get; set; }

		TestObjectType TestObjectType { get; }

		ObservableCollection<string> ValidationErrors { get; }
		ObservableCollection<IQuickFix> QuickFixes { get; }
	}
}
