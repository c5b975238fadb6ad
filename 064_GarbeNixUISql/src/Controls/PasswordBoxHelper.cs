/*
 * Lets a WPF PasswordBox take part in data binding through attached properties, since its Password
 * is not a dependency property. Setting BindPassword to true subscribes to the box's
 * PasswordChanged event, and each keystroke copies Password into BoundPassword. A change to
 * BoundPassword from a binding is written back into the box. A private UpdatingPassword flag marks
 * copies that started in the box, so they are not written back into it. BindPassword must be true
 * before BoundPassword changes, or the new value is not pushed into the box.
 */
#region Using Statements

using System;
using System.Windows;
using System.Windows.Controls;

#endregion

namespace GarbeNix.UI.Sql.Controls
{
    public static class PasswordBoxHelper
    {
        /// <summary>
        /// Opt-in switch; its change callback adds or removes the PasswordChanged handler.
        /// </summary>
        public static readonly DependencyProperty BindPassword = DependencyProperty.RegisterAttached("BindPassword", typeof (bool), typeof (PasswordBoxHelper),
                                                                                                     new PropertyMetadata(false, OnBindPasswordChanged));

        /// <summary>
        /// The bindable copy of the password, defaulting to an empty string.
        /// </summary>
        public static readonly DependencyProperty BoundPassword = DependencyProperty.RegisterAttached("BoundPassword", typeof (string), typeof (PasswordBoxHelper),
                                                                                                      new PropertyMetadata(string.Empty, OnBoundPasswordChanged));

        /// <summary>
        /// Private per-box guard that is true only while HandlePasswordChanged is copying the box's
        /// text outward.
        /// </summary>
        private static readonly DependencyProperty UpdatingPassword = DependencyProperty.RegisterAttached("UpdatingPassword", typeof (bool), typeof (PasswordBoxHelper), new PropertyMetadata(false));

        public static bool GetBindPassword(DependencyObject dependencyObject)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            return (bool) dependencyObject.GetValue(BindPassword);
        }

        public static string GetBoundPassword(DependencyObject dependencyObject)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            return (string) dependencyObject.GetValue(BoundPassword);
        }

        public static void SetBindPassword(DependencyObject dependencyObject, bool value)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            dependencyObject.SetValue(BindPassword, value);
        }

        public static void SetBoundPassword(DependencyObject dependencyObject, string value)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            dependencyObject.SetValue(BoundPassword, value);
        }

        private static bool GetUpdatingPassword(DependencyObject dp)
        {
            return (bool) dp.GetValue(UpdatingPassword);
        }

        private static void HandlePasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;

            // The flag is raised before BoundPassword is set, so OnBoundPasswordChanged sees it
            // and leaves the box as it is.
            SetUpdatingPassword(passwordBox, true);
            SetBoundPassword(passwordBox, passwordBox.Password);
            SetUpdatingPassword(passwordBox, false);
        }

        private static void OnBindPasswordChanged(DependencyObject dp, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = dp as PasswordBox;

            if (passwordBox == null)
            {
                return;
            }

            var oldValue = (bool) e.OldValue;
            var newValue = (bool) e.NewValue;

            // Removing the old handler before adding the new one keeps a box from being subscribed
            // twice.
            if (oldValue)
            {
                passwordBox.PasswordChanged -= HandlePasswordChanged;
            }

            if (newValue)
            {
                passwordBox.PasswordChanged += HandlePasswordChanged;
            }
        }

        private static void OnBoundPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = d as PasswordBox;

            // Does nothing for elements that are not a PasswordBox, or while BindPassword is
            // false.
            if (passwordBox == null || !GetBindPassword(d))
            {
                return;
            }

            // The handler is detached while Password is assigned, so that write does not fire
            // HandlePasswordChanged and copy the value back.
            passwordBox.PasswordChanged -= HandlePasswordChanged;

            var newPassword = (string) e.NewValue;

            // Skipped when the change came from the box itself, since its text is already current.
            if (!GetUpdatingPassword(passwordBox))
            {
                passwordBox.Password = newPassword;
            }

            passwordBox.PasswordChanged += HandlePasswordChanged;
        }

        private static void SetUpdatingPassword(DependencyObject dp, bool value)
        {
            dp.SetValue(UpdatingPassword, value);
        }
    }
}
