/*
 * Outcome of validating a path: a status plus the matched objects, which are present on success
 * only.
 */
using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI.Enums;

namespace ComparisonDocumentation
{
  internal class PathValidationResult
  {
    public IEnumerable<ICarbonObject> Results { get; private set; }
    public PathBuilderValidationMessageStatus Status { get; private set; }

    /// <summary>
    /// The private constructor forces creation through the three factory methods, which keeps
    /// Status and Results consistent.
    /// </summary>
    private PathValidationResult()
    {
    }

    public static PathValidationResult Failure()
    {
      // Failure and SyntaxError both leave Results null, so callers must check Status before
      // enumerating Results.
      return new PathValidationResult { Status = PathBuilderValidationMessageStatus.Failure, Results = null };
    }

    public static PathValidationResult Success(IEnumerable<ICarbonObject> proxies)
    {
      return new PathValidationResult { Status = PathBuilderValidationMessageStatus.Success, Results = proxies };
    }

    public static PathValidationResult SyntaxError()
    {
      return new PathValidationResult { Status = PathBuilderValidationMessageStatus.SyntaxError, Results = null };
    }
  }
}
