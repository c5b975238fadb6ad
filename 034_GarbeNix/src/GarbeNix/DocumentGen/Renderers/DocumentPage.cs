using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using App.Support;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.DocumentGen.Enumerations;
using System.ComponentModel;

namespace GarbeNix.DocumentGen.Renderers
{
	/// <summary>
	/// Represents a single document page.
	/// </summary>
    [Localizable(false)]
	public class DocumentPage
	{
		/// <summary>
		/// Characters in this set are not allowed in file names or would clash in links; the regex
		/// below uses the same pattern.
		/// </summary>
		private const string _fileTitleValidationPattern = @"[\\\/:\*\?""'<>|\#\+\%\&]";

		private readonly IList<Topic> _topics;
		private bool _containsToc;

		/// <summary>
		/// Initializes a new instance of the <see cref="DocumentPage"/> class.
		/// </summary>
		/// <param name="pageNumber">
		/// The page number.
		/// </param>
		public DocumentPage(int pageNumber)
		{
			this.PageNumber = pageNumber;
            _topics = new List<Topic>(0);
		}

		/// <summary>
		/// Gets a value indicating whether [contains toc].
		/// </summary>
		/// <value>
		/// <c>true</c> if [contains toc]; otherwise, <c>false</c>.
		/// </value>
		public bool ContainsToc
		{
			get
			{
				// The walk stops at the first contents list found, and later topics are skipped
				// once the flag is set.
				var recursor = new Recursor<DocumentObject>();
				recursor.PreRecurseItem += this.PageTocRecursorPreRecurseItem;

				_topics.Each(
					(x) =>
					{
						// The flag is never reset, so once a contents list is found this stays
						// true for the page even if topics change.
						if (!_containsToc)
							recursor.RecurseWithTopLevelEvents(x);
					});

				return _containsToc;
			}
		}

		/// <summary>
		/// Gets the file title.
		/// </summary>
		/// <value>
		/// The file title.
		/// </value>
		public string FileTitle
		{
			// Disallowed characters are removed, not replaced, so "A/B: C" becomes "AB C".
			get { return _fileTitleRegex.Replace(this.FileTitleInternal, String.Empty); }
		}

		/// <summary>
		/// Gets the first topic's title.
		/// </summary>
		/// <value>
		/// The first topic's title.
		/// </value>
		public string FirstTopicTitle
		{
			get
			{
				var topic = _firstTopic;
				// A page with no topics is titled from its page number using a resource format.
				return topic == null ? String.Format(CultureInfo.CurrentCulture, ImageResources.DocumentPage_PageNumber, this.PageNumber) : topic.Title;
			}
		}

		/// <summary>
		/// Gets the page number.
		/// </summary>
		/// <value>
		/// The page number.
		/// </value>
		public int PageNumber { get; private set; }

		/// <summary>
		/// Gets the relative path.
		/// </summary>
		/// <value>
		/// The relative path.
		/// </value>
		public string RelativePath
		{
			get
			{
				// Walks up from the first topic to its ancestors and uses the nearest path set, so
				// nested topics inherit a parent's folder.
				for (var iterator = _firstTopic; iterator != null; iterator = iterator.ParentTopic)
				{
					if (!String.IsNullOrEmpty(iterator.RelativePath))
						return iterator.RelativePath.Replace(@"\", "/");
				}

				return string.Empty;
			}
		}

		/// <summary>
		/// Gets the title.
		/// </summary>
		/// <value>
		/// The title.
		/// </value>
		public string Title
		{
			get { return this.FirstTopicTitle; }
		}

		/// <summary>
		/// Gets the topics in this page.
		/// </summary>
		/// <value>
		/// The topics.
		/// </value>
		public IEnumerable<Topic> Topics
		{
			get { return _topics; }
		}

		/// <summary>
		/// Gets the file title internal.
		/// </summary>
		/// <value>
		/// The file title internal.
		/// </value>
		private String FileTitleInternal
		{
			get
			{
				var topic = _firstTopic;
				// Page one is always the default page, whatever its topics are called.
				if (this.PageNumber == 1)
					return "_default";

				if (topic != null)
				{
					var text = topic.Title;
					// Titles are cut to 64 characters so file names stay bounded; trailing spaces
					// left by the cut are trimmed.
					if (text.Length > 64)
						text = text.Substring(0, 64).TrimEnd();
					// Page 12 titled "Intro" gives "000012.Intro"; the zero padding keeps file
					// names sorted in page order.
					return this.PageNumber.ToString("000000", CultureInfo.InvariantCulture) + "." + text;
				}

				return this.PageNumber.ToString("000000", CultureInfo.InvariantCulture);
			}
		}

		/// <summary>
		/// Gets the first topic.
		/// </summary>
		/// <value>
		/// The first topic.
		/// </value>
		private Topic _firstTopic
		{
			get { return _topics.Count <= 0 ? null : _topics[0]; }
		}

		internal void Add(Topic topic)
		{
			_topics.Add(topic);
			// The topic is linked back to this page so its page can be found from the topic.
			topic.PageObject = this;
		}

		/// <exclude />
		private void PageTocRecursorPreRecurseItem(object sender, PreRecurseEventArgs<DocumentObject> e)
		{
			if (e.Item is TableOfContents)
			{
				_containsToc = true;
				// Cancelling stops the walk once a contents list is found, since one is enough.
				e.Cancel = true;
			}
		}

		private static readonly Regex _fileTitleRegex = new Regex(@"[\\\/:\*\?""'<>|\#\+\%\&]", RegexOptions.Compiled);
	}
}
