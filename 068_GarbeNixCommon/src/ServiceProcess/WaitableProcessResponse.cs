/*
 * Carries the outcome of a waited-for process as one of three states: aborted, failed with an
 * exception, or succeeded with a typed result. Each internal constructor sets every property, and
 * outside code can only read them, so callers check Succeeded or Aborted before using
 * ResponseObject or the error fields.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.ServiceProcess
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct")]
  public class WaitableProcessResponse<TResponseType>
  {
    /// <summary>
    /// With aborted false this gives a failure that has no error details, so Succeeded alone cannot
    /// tell an abort from a failure.
    /// </summary>
    internal WaitableProcessResponse(bool aborted)
    {
      Succeeded = false;
      Aborted = aborted;
      ErrorMessage = null;
      ErrorException = null;
      ResponseObject = default(TResponseType);
    }
    /// <summary>
    /// Reads exception.Message, so passing null throws NullReferenceException here.
    /// </summary>
    internal WaitableProcessResponse(Exception exception)
    {
      Succeeded = false;
      Aborted = false;
      ErrorMessage = exception.Message;
      ErrorException = exception;
      ResponseObject = default(TResponseType);
    }
    internal WaitableProcessResponse(TResponseType responseObject)
    {
      Succeeded = true;
      Aborted = false;
      ErrorMessage = null;
      ErrorException = null;
      ResponseObject = responseObject;
    }
    public bool Aborted { get; private set; }
    public Exception ErrorException { get; private set; }
    public string ErrorMessage { get; private set; }
    public TResponseType ResponseObject { get; private set; }
    public bool Succeeded { get; private set; }
  }
}
