/*
 * Startup context for the best-practices display; it holds an empty configuration object and
 * exposes no context value.
 */
using GarbeNix.UI.Events.Global;

namespace GarbeNix.UI.Sql.Contexts
{
	public sealed class BestPracticesStartupConfiguration
	{
	}

	public class BestPracticesDisplayContext: IStartupContext
	{
		public BestPracticesDisplayContext(BestPracticesStartupConfiguration startupConfiguration)
		{
			BestPracticesStartupConfiguration = startupConfiguration;
		}

		public BestPracticesStartupConfiguration BestPracticesStartupConfiguration { get; private set; }

		/// <summary>
		/// Always null, unlike SsisDisplayContext, which returns its startup parameters here.
		/// </summary>
		public object Context { get { return null; } }
	}
}
