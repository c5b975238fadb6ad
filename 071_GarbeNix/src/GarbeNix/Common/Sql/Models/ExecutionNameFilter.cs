/*
 * Holds a filter kind and a filter value for execution names and raises PropertyChanged whenever
 * either one really changes, so bound views stay in step.
 */
namespace GarbeNix.Common.Sql.Models
{
	using System.ComponentModel;
	using Enums;

	public class ExecutionNameFilter : INotifyPropertyChanged
	{
		/// <summary>
		/// These names go out in PropertyChanged events and match the property names, so listeners
		/// can tell which property changed.
		/// </summary>
		public const string ExecutionNameFilterTypePropertyName = "ExecutionNameFilterType";
		public const string ExecutionNameFilterValuePropertyName = "ExecutionNameFilterValue";

		private ExecutionNameFilterType _executionNameFilterType;
		private string _executionNameFilterValue;

		public event PropertyChangedEventHandler PropertyChanged;

		public ExecutionNameFilterType ExecutionNameFilterType
		{
			get { return _executionNameFilterType; }

			set
			{
				// Assigning the current value returns early and raises no event.
				if (_executionNameFilterType == value)
				{
					return;
				}

				_executionNameFilterType = value;
				OnPropertyChanged(ExecutionNameFilterTypePropertyName);
			}
		}

		public string ExecutionNameFilterValue
		{
			get { return _executionNameFilterValue; }

			set
			{
				if (_executionNameFilterValue == value)
				{
					return;
				}

				_executionNameFilterValue = value;
				OnPropertyChanged(ExecutionNameFilterValuePropertyName);
			}
		}

		protected virtual void OnPropertyChanged(string propertyName)
		{
			// Copying the handler to a local keeps an unsubscribe between the null check and the
			// call from causing a null reference.
			var handler = PropertyChanged;
			if (handler != null)
			{
				handler(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}
}
