using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class ExceptionHelper
    {
        public const string ThrowsMethodName = "Throws";

        /// <summary>
        /// A utility function which uses (potentially) a set of accepted
        /// exception types and checks that the given action throws one of
        /// these exception types.
        /// </summary>
        /// <returns>
        /// Whether a matching exception was thrown, and the type of the thrown exception.
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is the point of this method.")]
        public static Tuple<bool, Type> Throws(Action action, IEnumerable<Type> expectedTypes, bool includeDerivedTypes)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            if (expectedTypes == null)
            {
                throw new ArgumentNullException("expectedTypes");
            }

            // Stays null when the action doesn't throw. A null type matches nothing, so the result
            // is then (false, null).
            Type actualExceptionType = null;

            try
            {
                // Every exception is caught here, so none escapes to the caller.
                action.Invoke();
            }
            catch (Exception exception)
            {
                actualExceptionType = exception.GetType();
            }

            // With derived types, expecting ArgumentException also accepts ArgumentNullException.
            // Without them, only the exact type matches. Empty expectedTypes always gives false.
            return new Tuple<bool, Type>(expectedTypes.Any(x => includeDerivedTypes ? x.IsAssignableFrom(actualExceptionType) : actualExceptionType == x), actualExceptionType);
        }
    }
}
