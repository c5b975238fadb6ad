/*
 * Exposes an entity's resolved schema type entry and its type name.
 */
using System;
using Garvibex.SchemaEngine.SchemaElements;

namespace GarbeNix.SqlEditor.Tokenization.Entities {
	internal interface ITypedEntity {
		SysEntry Type { get; }
		string TypeName { get; }
	}
}
