namespace GarbeNix.Common.Helper
{
    using System;
    using System.Threading;

    /// <summary>
    ///   Provides helper methods for attempting operations.
    /// </summary>
    public static class Attempt
    {
        /// <summary>
        ///   Attempts the specified method, avoiding rethrowing certain serious exceptions.
        /// </summary>
        /// <param name="methodToAttempt"> The method to attempt. </param>
        /// <param name="rethrowFactory"> The method to generate the rethrow exception. </param>
        /// <exception cref="ArgumentNullException"> The parameters are null. </exception>
        public static void Action(Action methodToAttempt, Func<Exception, Exception> rethrowFactory)
        {
            if (methodToAttempt == null)
            {
                throw new ArgumentNullException("methodToAttempt");
            }

            if (rethrowFactory == null)
            {
                throw new ArgumentNullException("rethrowFactory");
            }

            // ThreadAbortException and OutOfMemoryException pass through unchanged. Any other
            // exception is replaced by whatever rethrowFactory returns, and the original stack
            // survives only if the factory keeps ex, for example as an inner exception.
            try
            {
                methodToAttempt();
            }
            catch (ThreadAbortException)
            {
                throw;
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw rethrowFactory(ex);
            }
        }

        /// <summary>
        ///   Attempts the specified method, avoiding rethrowing certain serious exceptions.
        /// </summary>
        /// <typeparam name="T"> The type returned by the method. </typeparam>
        /// <param name="methodToAttempt"> The method to attempt. </param>
        /// <param name="rethrowFactory"> The method to generate the rethrow exception. </param>
        /// <returns> </returns>
        /// <exception cref="ArgumentNullException"> The parameters are null. </exception>
        public static T Func<T>(Func<T> methodToAttempt, Func<Exception, Exception> rethrowFactory)
        {
            if (methodToAttempt == null)
            {
                throw new ArgumentNullException("methodToAttempt");
            }

            if (rethrowFactory == null)
            {
                throw new ArgumentNullException("rethrowFactory");
            }

            // Same rule as Action. The value is returned only when methodToAttempt finishes
            // without throwing.
            try
            {
                return methodToAttempt();
            }
            catch (ThreadAbortException)
            {
                throw;
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw rethrowFactory(ex);
            }
        }
    }
}
