/*
 * Computes the rectangle, in view coordinates, that an open IntelliPrompt session's popup is
 * placed against, from the session's text range in the view's current snapshot. It returns
 * Rect.Empty when the session is null or closed, or when both ends of the range lie on hidden
 * lines.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt
{
    using System;
    using System.Windows;

    using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

    internal static class IntelliPromptSessionExtensions
    {
        public static Rect GetPlacementRectangle(this IIntelliPromptSession intelliPromptSession)
        {
            if (intelliPromptSession != null && 
                intelliPromptSession.IsOpen)
            {
                var view = intelliPromptSession.View;
                // Translating to the current snapshot keeps the offsets valid after edits made
                // since the session opened, with RightEdgeGreedy letting the range's end follow
                // text typed at its right edge.
                var offsetRange = intelliPromptSession.SnapshotRange.TranslateTo(view.CurrentSnapshot, ActiproSoftware.Text.TextRangeTrackingModes.RightEdgeGreedy);
                var firstViewLine = view.GetViewLine(offsetRange.StartOffset);
                // The end offset is exclusive, so the last character sits at EndOffset - 1; Max
                // keeps an empty range on its start, e.g. start 10 and end 10 give 10, not 9.
                var lastOffset = Math.Max(offsetRange.StartOffset, offsetRange.EndOffset - 1);
                var lastViewLine = view.GetViewLine(lastOffset);

                // handle cases where one or both of the lines are not visible
                if (firstViewLine.Visibility != ActiproSoftware.Windows.Controls.SyntaxEditor.TextViewLineVisibility.Hidden)
                {
                    if (lastViewLine.Visibility != ActiproSoftware.Windows.Controls.SyntaxEditor.TextViewLineVisibility.Hidden)
                    {
                        var rStart = view.TransformFromTextArea(firstViewLine.GetCharacterBounds(offsetRange.StartOffset).Rect);
                        var rEnd = view.TransformFromTextArea(lastViewLine.GetCharacterBounds(lastOffset).Rect);
                        // Zero width at the start character's left edge, spanning from the first
                        // line's top to the last line's bottom, so a multi-line range yields one
                        // rectangle covering every line.
                        return new Rect(rStart.Left, rStart.Top, 0, rEnd.Bottom - rStart.Top);
                    }
                    else
                    {
                        // Only the first line shows, so the start character's own bounds are used.
                        return view.TransformFromTextArea(firstViewLine.GetCharacterBounds(offsetRange.StartOffset).Rect);
                    }
                }
                else if (lastViewLine.Visibility != ActiproSoftware.Windows.Controls.SyntaxEditor.TextViewLineVisibility.Hidden)
                {
                    // Only the last line shows, so the last character's bounds are used.
                    return view.TransformFromTextArea(lastViewLine.GetCharacterBounds(lastOffset).Rect);
                }
            }
            
            return Rect.Empty;
        }
    }
}
