using System;
using System.Threading;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Wraps up the boilerplate code needed to attempt an operation and rethrow its failures as other exceptions.
	/// </summary>
	public static class Attempt {
		/// <summary>
		/// Attempts to execute a method and throws another exception subclass from an exception.
		/// </summary>
		/// <param name="methodToAttempt">The method to attempt.</param>
		/// <param name="rethrowFactory">The new exception to throw if the method fails.</param>
		public static void Action(Action methodToAttempt, Func<Exception, Exception> rethrowFactory) {
			// Both arguments are checked before the method runs, so a null factory is reported
			// without side effects.
			if(methodToAttempt == null) throw new ArgumentNullException("methodToAttempt");
			if(rethrowFactory == null) throw new ArgumentNullException("rethrowFactory");

			// ReSharper disable CatchAllClause

			try {
				methodToAttempt();
			}
			catch(ThreadAbortException) {
				// Thread aborts and out-of-memory failures pass through unwrapped; every other
				// exception goes to rethrowFactory.
				throw;
			}
			catch(OutOfMemoryException) {
				throw;
			}
			catch(Exception exception) {
				// ReSharper disable AssignNullToNotNullAttribute
				throw rethrowFactory(exception);
				// ReSharper restore AssignNullToNotNullAttribute
			}

			// ReSharper restore CatchAllClause
		}

		/// <summary>
		/// Attempts to execute a method and throws another exception subclass from an exception.
		/// </summary>
		/// <typeparam name="T"> The Type of result expected.</typeparam>
		/// <param name="methodToAttempt">The method to attempt.</param>
		/// <param name="rethrowFactory">The new exception to throw if the method fails.</param>
		/// <returns>The result of the method        which is the methodToAttempt, or rethrowFactory Func as an exception.</returns>
		public static T Func<T>(Func<T> methodToAttempt, Func<Exception, Exception> rethrowFactory) {
			// Same rules as Action. If the factory returns null, the throw raises
			// NullReferenceException instead.
			if(methodToAttempt == null) throw new ArgumentNullException("methodToAttempt");
			if(rethrowFactory == null) throw new ArgumentNullException("rethrowFactory");

			// ReSharper disable CatchAllClause

			try {
				// An exception thrown by rethrowFactory itself propagates in place of the wrapped
				// one.
				return methodToAttempt();
			}
			catch(ThreadAbortException) {
				throw;
			}
			catch(OutOfMemoryException) {
				throw;
			}
			catch(Exception exception) {
				// ReSharper disable AssignNullToNotNullAttribute
				throw rethrowFactory(exception);
				// ReSharper restore AssignNullToNotNullAttribute
			}

			// ReSharper restore CatchAllClause
		}
	}//class
}//namespace
