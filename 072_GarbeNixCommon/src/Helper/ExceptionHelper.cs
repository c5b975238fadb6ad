using System;
using System.Text;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// The messages of an exception and of each inner exception, one a line.
    /// </summary>
    public static class ExceptionHelper
    {
        public static string GetUnwoundMessages(this Exception exception)
        {
            var builder = new StringBuilder();
            for (Exception current = exception; current != null; current = current.InnerException)
            {
                if (builder.Length > 0)
                {
                    builder.AppendLine();
                }

                builder.Append(current.Message);
            }

            return builder.ToString();
        }
    }
}
