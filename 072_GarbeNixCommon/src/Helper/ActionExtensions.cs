using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Extension class for raising Actions.
	/// </summary>
	public static class ActionExtensions {
		/// <summary>
		/// Raises an Action if defined.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Totally stupid suggestion.")]
		public static void Raise(this Action action) {
			//Copy reference to make sure the action is not nulled while checking.
			var nonNullAction = action;
			// A null action is a silent no-op, so callers need not check before raising.
			// Exceptions thrown by the action reach the caller unchanged.
			if(nonNullAction != null) nonNullAction();
		}

		/// <summary>
		/// Raises an Action if defined.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Totally stupid suggestion.")]
		public static void Raise<T>(this Action<T> action, T parameter) {
			//Copy reference to make sure the action is not nulled while checking.
			var nonNullAction = action;
			// Same rule as the parameterless overload: null does nothing, otherwise the parameter
			// is passed through as given.
			if(nonNullAction != null) nonNullAction(parameter);
		}

		/// <summary>
		/// Raises an Action if defined.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Totally stupid suggestion.")]
		public static void Raise<T1, T2>(this Action<T1, T2> action, T1 parameter1, T2 parameter2) {
			//Copy reference to make sure the action is not nulled while checking.
			var nonNullAction = action;
			// Same rule: null does nothing; parameters are passed in declared order.
			if(nonNullAction != null) nonNullAction(parameter1, parameter2);
		}

		/// <summary>
		/// Raises an Action if defined.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Totally stupid suggestion.")]
		public static void Raise<T1, T2, T3>(this Action<T1, T2, T3> action, T1 parameter1, T2 parameter2, T3 parameter3) {
			//Copy reference to make sure the action is not nulled while checking.
			var nonNullAction = action;
			// Same rule: null does nothing; parameters are passed in declared order.
			if(nonNullAction != null) nonNullAction(parameter1, parameter2, parameter3);
		}

		/// <summary>
		/// Raises an Action if defined.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Totally stupid suggestion.")]
		public static void Raise<T1, T2, T3, T4>(this Action<T1, T2, T3, T4> action, T1 parameter1, T2 parameter2, T3 parameter3, T4 parameter4) {
			//Copy reference to make sure the action is not nulled while checking.
			var nonNullAction = action;
			// Same rule: null does nothing; parameters are passed in declared order.
			if(nonNullAction != null) nonNullAction(parameter1, parameter2, parameter3, parameter4);
		}

	}//class
}//namespace
