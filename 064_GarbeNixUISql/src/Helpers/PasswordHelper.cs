namespace GarbeNix.UI.Sql.Helpers
{
	using System.Security;
	using System.Windows;

	/// <summary>
	/// This helper class provides the ability for a <see cref="System.Windows.Controls.PasswordBox" /> to expose its encrypted
	/// value for binding with a view model.
	/// </summary>
	public static class PasswordHelper
	{
		/// <summary>
		/// The EncryptedPassword dependency property marker used by the
		/// helper class when accessing the value of the property.
		/// </summary>
		public static readonly DependencyProperty EncryptedPasswordProperty =
			DependencyProperty.RegisterAttached(
				"EncryptedPassword",
				typeof(SecureString),
				typeof(PasswordHelper));

		/// <summary>
		/// Gets the encrypted password.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <returns>
		/// Must return SecureString otherwise WPF's architecture crashes when trying
		/// to clone it during non visible state of PasswordBox
		/// </returns>
		public static SecureString GetEncryptedPassword(DependencyObject obj)
		{
			// A null target gives null instead of throwing, and the setter below ignores a null
			// target.
			return (SecureString)obj?.GetValue(EncryptedPasswordProperty);
		}

		/// <summary>
		/// Sets the encrypted password.
		/// </summary>
		/// <param name="obj">The obj.</param>
		/// <param name="value">The value.</param>
		public static void SetEncryptedPassword(DependencyObject obj, SecureString value)
		{
			obj?.SetValue(EncryptedPasswordProperty, value);
		}
	}
}
