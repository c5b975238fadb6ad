/*
 * Gives callers one creation point for SqlCompletionSession, passing the item list and callback
 * straight to its constructor.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    internal static class CompletionSessionFactory
    {
        public static SqlCompletionSession CreateSession(IEnumerable<ISqlCompletionItem> listItems, Action onCompleted)
        {
            return new SqlCompletionSession(listItems, onCompleted);
        }
    }
}
