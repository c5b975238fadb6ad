/*
 * Extension methods on IFeature: one joins the product name and title with " / ", the other
 * collects every action's default hotkey across the action categories and drops nulls; a null
 * feature or null categories give an empty string or an empty sequence.
 */
namespace GarbeNix.UI.Helper
{
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.UI.Extensibility.Interfaces;

    public static class FeatureExtensions
    {
        public static string FullTitle(this IFeature feature)
        {
            if (feature == null)
            {
                return string.Empty;
            }

            return feature.ProductName + " / " + feature.Title;
        }

        public static IEnumerable<IHotkeySet> GetDefaultHotkeys(this IFeature feature)
        {
            if (feature != null)
            {
                if (feature.ActionCategories != null)
                {
                    // The query is lazy, so categories and actions are read only when the caller
                    // enumerates the result.
                    return
                        feature.ActionCategories.SelectMany(a => a.Actions, (a, b) => b.DefaultHotkey)
                            .Where(x => x != null);
                }
            }

            return Enumerable.Empty<IHotkeySet>();
        }
    }
}
