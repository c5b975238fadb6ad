/*
 * Immutable pair of a location string and a filter string, both set once by the constructor, with
 * null accepted for either.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Messages
{
	public class OpenFileDialogMessage
	{
		private readonly string _currentLocation;
		private readonly string _filter;

		public string CurrentLocation { get
		{
			return _currentLocation;
		}
		}

		public string Filter { get {
		return _filter;
		} 
		}

		public OpenFileDialogMessage(string currentLocation, string filter)
		{
			_currentLocation = currentLocation;
			_filter = filter;
		}
	}
}
