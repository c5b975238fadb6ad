/*
 * Abstract base for events carrying one boolean fixed at construction.
 */
namespace GarbeNix.UI.Events.Global
{
	public abstract class BoolEvent
	{
		private readonly bool _value;

		protected BoolEvent(bool value)
		{
			_value = value;
		}

		public bool Value
		{
			get { return _value; }
		}
	}
}
