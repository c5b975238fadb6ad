/*
 * Lets code outside the assembly build WaitableProcessResponse values, whose constructors are
 * internal, by naming the outcome: aborted, completed with a result, or failed with an exception.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.ServiceProcess
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct")]
  public static class WaitableProcessResponseFactory
  {
    /// <summary>
    /// Always sets Aborted to true; no factory method produces the non-aborted failure that has no
    /// error.
    /// </summary>
    public static WaitableProcessResponse<TResponseType> GetAbortedResponse<TResponseType>()
    {
      return new WaitableProcessResponse<TResponseType>(true);
    }
    public static WaitableProcessResponse<TResponseType> GetCompletedResponse<TResponseType>(TResponseType responseObject)
    {
      return new WaitableProcessResponse<TResponseType>(responseObject);
    }
    public static WaitableProcessResponse<TResponseType> GetFailedResponse<TResponseType>(Exception exception)
    {
      return new WaitableProcessResponse<TResponseType>(exception);
    }
  }
}
