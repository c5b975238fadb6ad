/*
 * Message carrying a window title, a list of test element source items and the id of the test
 * suite designer view model instance it concerns. The constructor throws ArgumentNullException for
 * a null, empty or whitespace-only title and for a null list. The list is kept by reference.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Core.Wrappers;

namespace GarbeNix.LegiTest.Core.Messages
{
	public class SetSourcesWindowContentMessage
	{
		private readonly string _title;
		private readonly IList<TestElementSourceItem> _sources;

		public SetSourcesWindowContentMessage(string title, IList<TestElementSourceItem> sources, Guid testSuiteDesignerViewModelInstanceId)
		{
			if (string.IsNullOrWhiteSpace(title))
			{
				throw new ArgumentNullException("title");
			}

			if (sources == null)
			{
				throw new ArgumentNullException("sources");
			}

			_title = title;
			_sources = sources;
			TestSuiteDesignerViewModelInstanceId = testSuiteDesignerViewModelInstanceId;
		}

		public string Title
		{
			get
			{
				return _title;
			}
		}

		public IList<TestElementSourceItem> Sources
		{
			get
			{
				return _sources;
			}
		}

		public Guid TestSuiteDesignerViewModelInstanceId { get; private set; }
	}
}
