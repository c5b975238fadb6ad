using System;

namespace Garvibex.SchemaEngine.Configuration
{
	[AttributeUsage(AttributeTargets.All, AllowMultiple = false)]
	public sealed class SchemaModelExclusionAttribute : Attribute
	{
	}
}
