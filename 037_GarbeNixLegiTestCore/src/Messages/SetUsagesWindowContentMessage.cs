/*
 * Message carrying a window title, a list of usage tree items and the id of the test suite
 * designer view model instance it concerns. The constructor throws ArgumentNullException for a
 * null, empty or whitespace-only title and for a null list. The list is kept by reference.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Core.Refactoring;

namespace GarbeNix.LegiTest.Core.Messages
{
	public class SetUsagesWindowContentMessage
	{
		private readonly string _title;
		private readonly IList<TreeItem> _usagesTree;

		public SetUsagesWindowContentMessage(string title, IList<TreeItem> usagesTree, Guid testSuiteDesignerViewModelInstanceId)
		{
			if (string.IsNullOrWhiteSpace(title))
			{
				throw new ArgumentNullException("title");
			}

			if (usagesTree == null)
			{
				throw new ArgumentNullException("usagesTree");
			}

			_title = title;
			_usagesTree = usagesTree;
			TestSuiteDesignerViewModelInstanceId = testSuiteDesignerViewModelInstanceId;
		}

		public string Title
		{
			get
			{
				return _title;
			}
		}

		public IList<TreeItem> UsagesTree
		{
			get
			{
				return _usagesTree;
			}
		}

		public Guid TestSuiteDesignerViewModelInstanceId { get; private set; }
	}
}
