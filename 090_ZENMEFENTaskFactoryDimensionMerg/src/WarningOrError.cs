/*
 * Pairs a message with a warning-or-error flag, both fixed at construction, and picks a system
 * icon to show from that flag.
 */
using System.Drawing;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
	public class WarningOrError
	{
		private bool _isError;
		private string _message;

		public WarningOrError( bool isError, string message )
		{
			this._isError = isError;
			this._message = message;
		}

		public bool IsError
		{
			get
			{
				return this._isError;
			}
		}

		/// <summary>
		/// Errors get the exclamation icon and warnings get the information icon.
		/// </summary>
		public Icon Icon
		{
			get
			{
				if ( this._isError )
					return SystemIcons.Exclamation;
				else
					return SystemIcons.Information;
			}
		}

		public string Message
		{
			get
			{
				return this._message;
			}
		}
	}
}
