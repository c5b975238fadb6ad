using System;
using System.Globalization;

/// <summary>
/// Writes the updater's messages to the console, optionally in a colour.
/// </summary>
internal static class ConsoleWriter
{
    /// <summary>
    /// Writes an empty line.
    /// </summary>
    public static void Output()
    {
        Console.WriteLine();
    }

    /// <summary>
    /// Writes a line in the current colour.
    /// </summary>
    public static void Output(string message)
    {
        Console.WriteLine(message);
    }

    /// <summary>
    /// Writes a formatted line in the given colour, then restores the previous colour.
    /// </summary>
    public static void Output(ConsoleColor color, string format, params object[] args)
    {
        var previous = Console.ForegroundColor;
        Console.ForegroundColor = color;
        try
        {
            Console.WriteLine(args == null || args.Length == 0 ? format : string.Format(CultureInfo.CurrentCulture, format, args));
        }
        finally
        {
            Console.ForegroundColor = previous;
        }
    }
}
