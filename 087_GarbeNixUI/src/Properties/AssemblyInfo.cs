using System.Runtime.CompilerServices;

// The tests reach the token provider the activation view model is built with.
[assembly: InternalsVisibleTo("GarbeNix.UI.Tests")]
