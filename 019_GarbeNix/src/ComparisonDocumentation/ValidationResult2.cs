using System.Collections.Generic;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI.Enums;

namespace ComparisonDocumentation
{
  /// <summary>
  /// Validation outcome built only through its factories; Results is non-null only for Success, and
  /// callers should check Status before reading it.
  /// </summary>
  internal class ValidationResult2
  {
    public IEnumerable<ICarbonObject> Results { get; private set; }
    public PathBuilderValidationMessageStatus Status { get; private set; }

    private ValidationResult2()
    {
    }

    public static ValidationResult2 Failure()
    {
      return new ValidationResult2 { Status = PathBuilderValidationMessageStatus.Failure, Results = null };
    }

    /// <summary>
    /// The proxies are stored as passed, so an empty or null sequence still reports Success.
    /// </summary>
    public static ValidationResult2 Success(IEnumerable<ICarbonObject> proxies)
    {
      return new ValidationResult2 { Status = PathBuilderValidationMessageStatus.Success, Results = proxies };
    }

    public static ValidationResult2 SyntaxError()
    {
      return new ValidationResult2 { Status = PathBuilderValidationMessageStatus.SyntaxError, Results = null };
    }
  }
}
