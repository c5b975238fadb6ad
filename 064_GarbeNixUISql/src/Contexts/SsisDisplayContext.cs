/*
 * Startup context for the SSIS display; it wraps the given SsisDisplayStartupConfiguration and
 * returns it again as the untyped Context.
 */
using GarbeNix.UI.Events.Global;
using GarbeNix.Common.Sql.Contexts;

namespace GarbeNix.UI.Sql.Contexts
{
	public class SsisDisplayContext: IStartupContext
	{
		public SsisDisplayContext(SsisDisplayStartupConfiguration startupParameters)
		{
			StartupParameters = startupParameters;
		}

		public object Context { get { return StartupParameters; } }

		public SsisDisplayStartupConfiguration StartupParameters { get; private set; }
	}
}
