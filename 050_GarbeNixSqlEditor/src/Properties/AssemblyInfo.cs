using System.Runtime.CompilerServices;

// The lexer and its token types are internal; the tests drive them directly.
[assembly: InternalsVisibleTo("GarbeNix.SqlEditor.Tests")]
