using System;
using GarbeNix.UI.Activities;

namespace GarbeNix.CarbonFramework.Providers
{
	/// <summary>
	/// A progress reporter that hands progress on to another reporter but logs its messages under a message node of
	/// its own; the SSAS extractors (024 AmoDatabase, 025 AmoDatabase/AmoTabularModel) put one in place so that the
	/// messages of one database land under that database's node.
	/// </summary>
	public class ProgressReporterProxy : IProgressReporter
	{
		private readonly IProgressReporter _reporter;
		private readonly ActivityMessageNode _rootMessageNode;

		public ProgressReporterProxy(IProgressReporter reporter, ActivityMessageNode rootMessageNode)
		{
			if (reporter == null)
			{
				throw new ArgumentNullException("reporter");
			}

			_reporter = reporter;
			_rootMessageNode = rootMessageNode;
		}

		public ActivityMessageNode RootMessageNode
		{
			get { return _rootMessageNode; }
		}

		public void OnProgressUpdated(int percentComplete)
		{
			_reporter.OnProgressUpdated(percentComplete);
		}
	}
}
