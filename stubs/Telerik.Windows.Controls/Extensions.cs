// Stand-in for the Telerik UI for WPF visual tree helpers (ParentOfType, ChildrenOfType).
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public static class ParentOfTypeExtensions
    {
        /// <summary>The nearest ancestor of type T in the visual (or logical) tree, or null.</summary>
        public static T ParentOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            if (element == null) return null;
            var current = GetParent(element);
            while (current != null)
            {
                var match = current as T;
                if (match != null) return match;
                current = GetParent(current);
            }
            return null;
        }

        /// <summary>All descendants of type T in the visual tree, depth first.</summary>
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            if (element == null) yield break;
            int count = element is Visual || element is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetChildrenCount(element) : 0;
            for (int i = 0; i < count; i++)
            {
                var child = VisualTreeHelper.GetChild(element, i);
                var match = child as T;
                if (match != null) yield return match;
                foreach (var descendant in ChildrenOfType<T>(child)) yield return descendant;
            }
        }

        internal static DependencyObject GetParent(DependencyObject element)
        {
            DependencyObject parent = null;
            if (element is Visual || element is System.Windows.Media.Media3D.Visual3D) parent = VisualTreeHelper.GetParent(element);
            if (parent == null)
            {
                var frameworkElement = element as FrameworkElement;
                if (frameworkElement != null) parent = frameworkElement.Parent ?? frameworkElement.TemplatedParent;
                var contentElement = element as FrameworkContentElement;
                if (contentElement != null) parent = contentElement.Parent;
            }
            return parent;
        }
    }
}
