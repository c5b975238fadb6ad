/*
 * Declares a suite's parameter set: observable lists of parameters and mappings, optionally tied
 * to one suite id, with a change event. Typed lookups go by element id and property, or by
 * parameter name with a default; the set can merge from another set or from loose parameters and
 * mappings, choosing whether existing values are replaced.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq.Expressions;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestSuiteParameterSet : IXElementSerializable
	{
		Guid? ApplicableTestSuiteId { get; set; }
		ObservableCollection<ITestSuiteParameter> Parameters { get; }
		ObservableCollection<ITestSuiteParameterMapping> Mappings { get; }
		bool HasValues { get; }
		bool IsValid { get; }

		event EventHandler<EventArgs> ParameterSetChanged;

		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification="Required for compiler to understand expected expression tree.")]
		T GetTypedParameter<T>(Guid elementUniqueId, Expression<Func<T>> property);
		T GetTypedParameter<T>(Guid elementUniqueId, string propertyName, T defaultValue);
		T GetTypedParameter<T>(string parameterName, T defaultValue);
		string ExpandParametersAndEnvironmentVariables(string value);

		void Revalidate(ITestSuite suite);

		void MergeFrom(ITestSuiteParameterSet sourceSet, bool replaceExistingValues);
		void MergeParameters(IEnumerable<ITestSuiteParameter> parameters, bool replaceExistingValues);
		void MergeMappings(IEnumerable<ITestSuiteParameterMapping> mappings, bool replaceExistingValues);

		/// <summary>
		/// Mappings are found by element Guid and property name, and can be cleared for one element
		/// id or for several.
		/// </summary>
		ITestSuiteParameterMapping GetMappingFor(Guid elementId, string propertyName);
		void ClearMappingsFor(Guid uniqueId);
		void ClearMappingsFor(IEnumerable<Guid> uniqueIds);

		void SortParameters();

		void AddOrUpdateParameter<T>(string parameterName, T value);
		void RemoveParameter(string parameterName);
	}
}
