/*
 * Turns the schema objects held by each container into completion items whose extra text is an
 * OBJECT_ID('...') call naming the object. Both methods are lazy iterators: for each container
 * they walk SchemaScopedObjects, then TableChildObjects, fetch each entry's IntelliPromptCache
 * through the resolver, and copy the chosen cached item. The second method keeps only entries that
 * implement IDefinableObject.
 */
using System.Collections.Generic;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Options;
using Garvibex.SchemaEngine;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders {
	public static partial class DatabaseMemberListItemProvider {
		/// <summary>
		/// No work happens until the caller enumerates, so cache lookups run one entry at a time as
		/// items are pulled.
		/// </summary>
		public static IEnumerable<ISqlCompletionItem> GetEntriesFromSchemaScoopedObjects( IEnumerable<SchemaContainer> containers,
			IContainerResolver resolver, bool forceNonQualified ) {
			foreach ( SchemaContainer container in containers ) {
				foreach ( SysEntry obj in container.SchemaScopedObjects ) {
					IntelliPromptCache cache = IntelliPromptCache.GetIntelliPromptCacheForEntry( obj, resolver );

					// Entries with no cache produce no item and do not stop the loop.
					if ( cache == null )
						continue;

					// When forceNonQualified is true, the cached item meant for display without
					// qualification is copied.
					IntelliPromptMemberListItem item = forceNonQualified
						? cache.NonQualifiedMemberListItem
						: cache.MemberListItem;

					// A new item is built rather than the cached one being returned, so the cache
					// stays unchanged; a qualified name of dbo.Orders gives
					// OBJECT_ID('dbo.Orders').
					yield return new IntelliPromptMemberListItem( item.Text, item.ImageIndex, item.Description,
						"OBJECT_ID('" + obj.ObjectQualifiedName + "')", string.Empty );
				}

				foreach ( SysEntry obj in container.TableChildObjects ) {
					IntelliPromptCache cache = IntelliPromptCache.GetIntelliPromptCacheForEntry( obj, resolver );

					if ( cache == null )
						continue;

					IntelliPromptMemberListItem item = forceNonQualified
						? cache.NonQualifiedMemberListItem
						: cache.MemberListItem;

					yield return new IntelliPromptMemberListItem( item.Text, item.ImageIndex, item.Description,
						"OBJECT_ID('" + obj.ObjectQualifiedName + "')", string.Empty );
				}
			}
		}

		public static IEnumerable<ISqlCompletionItem> GetEntriesFromSchemaScoopedSqlObjects( IEnumerable<SchemaContainer> containers,
			IContainerResolver resolver, bool forceNonQualified ) {
			foreach ( SchemaContainer container in containers ) {
				foreach ( SysEntry obj in container.SchemaScopedObjects ) {
					// Entries that are not IDefinableObject are skipped before any cache lookup.
					if ( !( obj is IDefinableObject ) )
						continue;

					IntelliPromptCache cache = IntelliPromptCache.GetIntelliPromptCacheForEntry( obj, resolver );

					if ( cache == null )
						continue;

					IntelliPromptMemberListItem item = forceNonQualified
						? cache.NonQualifiedMemberListItem
						: cache.MemberListItem;

					yield return new IntelliPromptMemberListItem( item.Text, item.ImageIndex, item.Description,
						"OBJECT_ID('" + obj.ObjectQualifiedName + "')", string.Empty );
				}

				foreach ( SysEntry obj in container.TableChildObjects ) {
					if ( !( obj is IDefinableObject ) )
						continue;

					IntelliPromptCache cache = IntelliPromptCache.GetIntelliPromptCacheForEntry( obj, resolver );

					if ( cache == null )
						continue;

					IntelliPromptMemberListItem item = forceNonQualified
						? cache.NonQualifiedMemberListItem
						: cache.MemberListItem;

					yield return new IntelliPromptMemberListItem( item.Text, item.ImageIndex, item.Description,
						"OBJECT_ID('" + obj.ObjectQualifiedName + "')", string.Empty );
				}
			}
		}
	}
}
