/*
 * Lets a WPF PasswordBox take part in data binding through two attached properties. Setting
 * BindPassword to true subscribes to the box's PasswordChanged event. Each typed change is then
 * copied into BoundPassword, and a bound source writing BoundPassword is pushed into the box's
 * Password. The private UpdatingPassword flag marks copies that started in the box, so they are
 * not written back.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public static class PasswordBoxHelper
    {
        /// <summary>
        /// Target for the binding. Its change callback acts only on a PasswordBox whose
        /// BindPassword is already true, so a value set before BindPassword is not pushed into the
        /// box.
        /// </summary>
        public static readonly DependencyProperty BoundPassword =
            DependencyProperty.RegisterAttached("BoundPassword", typeof (string), typeof (PasswordBoxHelper),
                new PropertyMetadata(string.Empty, OnBoundPasswordChanged));

        public static readonly DependencyProperty BindPassword =
            DependencyProperty.RegisterAttached("BindPassword", typeof (bool), typeof (PasswordBoxHelper),
                new PropertyMetadata(false, OnBindPasswordChanged));

        /// <summary>
        /// True only while HandlePasswordChanged is copying the box's text out.
        /// </summary>
        private static readonly DependencyProperty UpdatingPassword =
            DependencyProperty.RegisterAttached("UpdatingPassword", typeof (bool), typeof (PasswordBoxHelper),
                new PropertyMetadata(false));

        public static void SetBindPassword(DependencyObject dependencyObject, bool value)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            dependencyObject.SetValue(BindPassword, value);
        }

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

        public static void SetBoundPassword(DependencyObject dependencyObject, string value)
        {
            if (dependencyObject == null)
            {
                throw new ArgumentNullException("dependencyObject");
            }

            dependencyObject.SetValue(BoundPassword, value);
        }

        private static void OnBoundPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = d as PasswordBox;
            if (passwordBox == null || !GetBindPassword(d)) return;
            // Detaching the handler before setting Password keeps that assignment from raising a
            // change that would be copied straight back into BoundPassword.
            passwordBox.PasswordChanged -= HandlePasswordChanged;

            var newPassword = (string) e.NewValue;

            // Skipped when the change came from the box itself, since Password already holds that
            // text.
            if (!GetUpdatingPassword(passwordBox))
            {
                passwordBox.Password = newPassword;
            }

            passwordBox.PasswordChanged += HandlePasswordChanged;
        }

        private static void OnBindPasswordChanged(DependencyObject dp, DependencyPropertyChangedEventArgs e)
        {
            var passwordBox = dp as PasswordBox;

            if (passwordBox == null)
            {
                return;
            }

            var wasBound = (bool) (e.OldValue);
            var needToBind = (bool) (e.NewValue);

            // The handler follows the flag: it is removed when the old value was true and added
            // when the new value is true.
            if (wasBound)
            {
                passwordBox.PasswordChanged -= HandlePasswordChanged;
            }

            if (needToBind)
            {
                passwordBox.PasswordChanged += HandlePasswordChanged;
            }
        }

        private static void HandlePasswordChanged(object sender, RoutedEventArgs e)
        {
            var passwordBox = sender as PasswordBox;
            // Raising the flag around the write lets OnBoundPasswordChanged recognise the change
            // as coming from the box and leave Password alone.
            SetUpdatingPassword(passwordBox, true);
            SetBoundPassword(passwordBox, passwordBox.Password);
            SetUpdatingPassword(passwordBox, false);
        }

        private static bool GetUpdatingPassword(DependencyObject dp)
        {
            return (bool) dp.GetValue(UpdatingPassword);
        }

        private static void SetUpdatingPassword(DependencyObject dp, bool value)
        {
            dp.SetValue(UpdatingPassword, value);
        }
    }
}
