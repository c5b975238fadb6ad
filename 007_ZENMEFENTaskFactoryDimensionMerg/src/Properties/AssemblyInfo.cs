using System.Reflection;
using System.Runtime.CompilerServices;

// The version the component's UITypeName names.
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: InternalsVisibleTo("ZENMEFEN.TaskFactory.DimensionMerge.Tests")]
