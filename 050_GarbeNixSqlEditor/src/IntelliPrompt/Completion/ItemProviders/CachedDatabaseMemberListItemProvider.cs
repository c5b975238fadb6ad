/*
 * Caches completion item lists per list type, in two separate caches chosen by whether
 * non-qualified names are forced. A miss builds the list through DatabaseMemberListItemProvider
 * and stores it, and Clear empties both caches after nulling each cached item's Tag.
 */
using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
	public class CachedDatabaseMemberListItemProvider
	{
		#region Fields (2)

		private readonly object _lockObject = new object();
		private readonly Dictionary<CodeCompletionListType, IList<ISqlCompletionItem>> _forcedListCache =
			new Dictionary<CodeCompletionListType, IList<ISqlCompletionItem>>();
		private readonly Dictionary<CodeCompletionListType, IList<ISqlCompletionItem>> _unforcedListCache =
			new Dictionary<CodeCompletionListType, IList<ISqlCompletionItem>>();

		#endregion Fields

		public void Clear()
		{
			lock(_lockObject)
			{
				foreach(var item in _forcedListCache.Values.SelectMany(x => x))
					item.Tag = null;
				foreach(var item in _unforcedListCache.Values.SelectMany(x => x))
					item.Tag = null;

				_forcedListCache.Clear();
				_unforcedListCache.Clear();
			}
		}

		#region _Public Methods_ (1)

		public IEnumerable<ISqlCompletionItem> GetItemsFor(CodeCompletionListType listType, IList<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
		{
			var dict = forceNonQualified
					   ? _forcedListCache
					   : _unforcedListCache;
			lock(_lockObject)
			{
				IList<ISqlCompletionItem> items;
				// The key is the list type alone, so a hit returns the stored list even when the
				// containers, options or resolver differ from those that built it.
				if(dict.TryGetValue(listType, out items))
					return items;
			}

			// The list is built outside the lock and materialized with ToList, so the cache holds
			// a fixed list. The store then replaces any entry written in the meantime.
			var list = DatabaseMemberListItemProvider.GetItemsFor(listType, containers, options, resolver, forceNonQualified).ToList();
			lock(_lockObject)
				dict[listType] = list;
			return list;
		}

		#endregion _Public Methods_
	}
}
