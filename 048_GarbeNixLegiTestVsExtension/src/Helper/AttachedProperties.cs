namespace GarbeNix.LegiTest.VsExtension.Helper
{
  using System;
  using System.Windows;
  using System.Windows.Automation;
  using System.Windows.Controls;

  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.Core.Helper;
  using GarbeNix.LegiTest.Core.Wrappers;
  using GarbeNix.LegiTest.VsExtension.ViewModels;

  /// <summary>
  /// Holder for custom or attached properties.
  /// </summary>
  public static class AttachedProperties
    {
        /// <summary>
        /// The is enabled property.
        /// </summary>
        public static readonly DependencyProperty IsEnabledProperty = DependencyProperty.RegisterAttached(
          "IsEnabled",
          typeof(bool),
          typeof(AttachedProperties),
          new PropertyMetadata(false));


        /// <summary>
        /// Sets the is enabled value.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="value">If set to <c>true</c> [value].</param>
        public static void SetIsEnabled(DependencyObject element, bool value)
        {
            // The attached property can only be set on a real element; a null target fails here
            // rather than inside SetValue.
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(IsEnabledProperty, value);
        }

        /// <summary>
        /// Gets the is enabled value.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns>True if enabled</returns>
        public static bool GetIsEnabled(DependencyObject element)
        {
            // Defaults to false through the registered metadata when the property was never set on
            // this element.
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            // The cast is safe because the property is registered with type bool, so GetValue
            // never yields another type.
            return (bool)element.GetValue(IsEnabledProperty);
        }
    }
}
