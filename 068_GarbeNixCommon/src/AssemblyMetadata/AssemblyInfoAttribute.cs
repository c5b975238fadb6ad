/*
 * Defines a string-taking attribute that keeps nothing, and tags this assembly with it.
 */
using System;

[assembly: AssemblyMetadata.AssemblyInfo("Season")]

namespace AssemblyMetadata
{
	internal class AssemblyInfoAttribute : Attribute
	{
		public AssemblyInfoAttribute(string str)
		{
		}
	}
}
