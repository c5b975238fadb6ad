/*
 * Shows InputBoxForm modally and turns its state into a bool plus an out value; the shorter
 * overloads default the value to empty and numericOnly to false. A cancel gives false and null,
 * otherwise true and the text, which may be empty.
 */
namespace GarbeNix.UI.Dialog
{
	public static class InputBox
	{
		public static bool Show(string title, string caption, out string enteredValue)
		{
			return Show(title, caption, string.Empty, false, out enteredValue);
		}

		public static bool Show(string title, string caption, string defaultValue, out string enteredValue)
		{
			return Show(title, caption, defaultValue, false, out enteredValue);
		}

		public static bool Show(string title, string caption, bool numericOnly, out string enteredValue)
		{
			return Show(title, caption, string.Empty, numericOnly, out enteredValue);
		}

		public static bool Show(string title, string caption, string defaultValue, bool numericOnly, out string enteredValue)
		{
			using(var form = new InputBoxForm(title, caption, defaultValue, numericOnly))
			{
				form.ShowDialog();

				if(form.Cancelled)
				{
					enteredValue = null;
					return false;
				}

				enteredValue = form.EnteredValue;
				return true;
			}
		}
	}
}
