/*
 * Declares the root test suite: it holds test groups, annotation types, custom keys, parameters
 * and quick-fix groups, tracks a dirty flag with a change event, raises an event when a group is
 * renamed, and carries server publishing, revision and target framework settings. It also creates
 * parameter providers, either suite-wide or for one owning test.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuite : IXElementSerializable, ITestAssetContainer, ITestObject
	{
		INotifiableList<ITestGroup> TestGroups { get; }
		INotifiableList<IAnnotationType> AnnotationTypes { get; }
		INotifiableList<ITestSuiteCustomKey> CustomKeys { get; }
		bool IsDirty { get; set; }

		event EventHandler<EventArgs> IsDirtyChanged;
		event EventHandler<ElementNameChangedEventArgs<ITestGroup>> GroupNameChanged;

		TestFrameworkType TargetFrameworkType { get; set; }

		void Revalidate();
		bool PublishToServer { get; set; }
		bool FailOnServerPublishFailure { get; set; }

		[SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings", Justification="Preferred for serialization.")]
		string ServerUrl { get; set; }

		/// <summary>
		/// EffectiveServerUrl is read-only beside the settable ServerUrl; both stay strings for
		/// serialization.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings", Justification="Compatibility with ServerUrl.")]
		string EffectiveServerUrl { get; }

		int Revision { get; set; }
		bool PushRevisionToAssembly { get; set; }

		/// <summary>
		/// AssetUsages is read-only, while LastAssetContentPath can be set.
		/// </summary>
		IEnumerable<IAssetUsage> AssetUsages { get; }
		string LastAssetContentPath { get; set; }

		ITestSuiteParameterSet Parameters { get; }
		INotifiableList<IQuickFixGroup> QuickFixGroups { get; }
		bool DisableRevalidation { get; set; }

		IParameterProvider CreateParameterProvider();
		IParameterProvider CreateParameterProvider(ITest owningTest);
	}
}
