using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.ServiceProcess
{
    /// <summary>
    /// Represents a managable response
    /// </summary>
    /// <typeparam name="TResponseType">The type of the response</typeparam>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct")]
    public class WaitableProcessResponse<TResponseType>
    {
        /// <summary>
        /// Indicates if the request was aborted
        /// </summary>
        public bool Aborted
        {
            get;
            private set;
        }

        /// <summary>
        /// Indicates if the web service responded to the request and performed the operation to completion.
        /// </summary>
        public bool Succeeded
        {
            get;
            private set;
        }

        /// <summary>
        /// If the web service fails to preform the activity, the error message or error object shoudl be populated.
        /// Inspect the Message property first because it is more portable.
        /// </summary>
        public string ErrorMessage
        {
            get;
            private set;
        }

        /// <summary>
        /// If the web service fails to preform the activity, the error message or error object shoudl be populated.
        /// Inspect the Message property first because it is more portable.
        /// </summary>
        public Exception ErrorException
        {
            get;
            private set;
        }

        /// <summary>
        /// The actual returned reponse object from the web method.
        /// </summary>
        public TResponseType ResponseObject
        {
            get;
            private set;
        }

        /// <summary>
        /// Initalizes the object with the interaction terminated.
        /// </summary>
        internal WaitableProcessResponse(bool terminated)
        {
            this.Succeeded = false;
            // Passing false gives a response that neither succeeded, aborted nor carries an error.
            this.Aborted = terminated;
            this.ErrorMessage = null;
            ErrorException = null;
            this.ResponseObject = default(TResponseType);
        }

        /// <summary>
        /// Inialized the object with the specified excrption.
        /// </summary>
        internal WaitableProcessResponse(Exception exception)
        {
            // A failed response is never marked aborted, so callers can tell a failure from an
            // abort by Aborted alone.
            this.Succeeded = false;
            this.Aborted = false;
            // The exception must not be null, since its message is read here.
            this.ErrorMessage = exception.Message;
            this.ErrorException = exception;
            this.ResponseObject = default(TResponseType);
        }

           /// <summary>
        /// Inialized the object with the specified response object.
        /// </summary>
        internal WaitableProcessResponse(TResponseType responseObject)
        {
            // Only this constructor sets Succeeded; the other two always leave it false.
            this.Succeeded = true;
            this.Aborted = false;
            this.ErrorMessage = null;
            this.ErrorException = null;
            // A completed response may carry a null or default object, so ResponseObject alone
            // does not show success.
            this.ResponseObject = responseObject;
        }
    }

    /// <summary>
    /// Factory to create a WaitableProcessResponse
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct")]
    public static class WaitableProcessResponseFactory
    {
        /// <summary>
        /// Aborted
        /// </summary>
        public static WaitableProcessResponse<TResponseType> GetAbortedResponse<TResponseType>()
        {
            // Aborted responses carry no error, so ErrorMessage and ErrorException are null and
            // ResponseObject is the default value.
            return new WaitableProcessResponse<TResponseType>(true);
        }

        /// <summary>
        /// Failed
        /// </summary>
        public static WaitableProcessResponse<TResponseType> GetFailedResponse<TResponseType>(Exception exception)
        {
            // ErrorMessage is copied from the exception when the response is built and stays fixed
            // afterwards.
            return new WaitableProcessResponse<TResponseType>(exception);
        }

        /// <summary>
        /// Completed
        /// </summary>
        public static WaitableProcessResponse<TResponseType> GetCompletedResponse<TResponseType>(TResponseType responseObject)
        {
            // The only factory path that yields Succeeded true.
            return new WaitableProcessResponse<TResponseType>(responseObject);
        }
    }
}
