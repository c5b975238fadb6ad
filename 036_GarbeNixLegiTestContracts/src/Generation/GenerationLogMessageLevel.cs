/*
 * Log levels from Error at zero up to Diagnostic at three.
 */
namespace GarbeNix.LegiTest.Contracts.Generation
{
	public enum GenerationLogMessageLevel
	{
		Error,
		Warning,
		Info,
		Diagnostic
	}
}
