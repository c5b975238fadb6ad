namespace GarbeNix.UI.Sql.Dialog
{
	using System.Windows;

	/// <summary>
	/// A plain alert: a title, a message and an OK button.
	/// </summary>
	public partial class AlsavioAlertWindow
	{
		public static readonly DependencyProperty TextProperty =
			DependencyProperty.Register("Text", typeof(string), typeof(AlsavioAlertWindow), new PropertyMetadata(null));

		public AlsavioAlertWindow()
		{
			InitializeComponent();
		}

		public string Text
		{
			get { return (string)GetValue(TextProperty); }
			set { SetValue(TextProperty, value); }
		}

		private void OnOkClick(object sender, RoutedEventArgs e)
		{
			DialogResult = true;
		}
	}
}
