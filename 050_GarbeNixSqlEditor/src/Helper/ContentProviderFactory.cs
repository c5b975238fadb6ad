/*
 * Creates IntelliPrompt content providers from HTML snippets, using the settable Instantiator
 * delegate when assigned and otherwise a SqlImageHtmlContentProvider.
 */
using System;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

namespace GarbeNix.SqlEditor.Helper
{
    public static class ContentProviderFactory
    {
        public static Func<string, IContentProvider> Instantiator { get; set; }

        public static IContentProvider CreateContentProvider(string htmlSnippet)
        {
            // Copied to a local so a concurrent reset to null cannot slip between check and call.
            var instantiator = Instantiator;
            if (instantiator != null)
            {
                return instantiator(htmlSnippet);
            }
            return new SqlImageHtmlContentProvider(htmlSnippet);
        }
    }
}
