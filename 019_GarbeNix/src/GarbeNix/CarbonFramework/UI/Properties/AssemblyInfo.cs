using System.Runtime.CompilerServices;

// The tests reach the type selection page's view model, which works on the internal TypeNameModel.
[assembly: InternalsVisibleTo("GarbeNix.CarbonFramework.UI.Tests")]
