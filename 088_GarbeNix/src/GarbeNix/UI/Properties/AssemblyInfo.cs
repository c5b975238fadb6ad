using System.Runtime.CompilerServices;

// The tests reach the activity log store and searcher, the plug-in loader and the activity bases.
[assembly: InternalsVisibleTo("GarbeNix.UI.Extended.Tests")]
