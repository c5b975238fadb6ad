namespace GarbeNix.Common.Providers.Ssrs
{
	using System.ComponentModel;

	using GarbeNix.Common.Attributes;
	using GarbeNix.Common.Providers.Ssrs.Messages;

	/// <summary>
	/// SSRS Monitoring profile
	/// </summary>
	public class SsrsMonitoringProfile : INotifyPropertyChanged
	{

		#region Private Members

		/// <summary>
		/// Underlying storage for <see cref="ConnectToServerMessage"/> property.
		/// </summary>
		private ConnectToServerMessage _connectToServerMessage;

		/// <summary>
		/// Underlying storage for <see cref="MaxSecondsToRetrieveData"/> property.
		/// </summary>
		private int _maxSecondsToRetrieveData;

		/// <summary>
		/// Underlying storage for <see cref="MostActiveUsersCount"/> property.
		/// </summary>
		private int _mostActiveUsersCount;

		/// <summary>
		/// Underlying storage for <see cref="MostFrequentReportsCount"/> property.
		/// </summary>
		private int _mostFrequentReportsCount;

		/// <summary>
		/// Underlying storage for the Polling Interval property.
		/// </summary>
		private int _pollingIntervalInSeconds;

		/// <summary>
		/// Underlying storage for <see cref="SlowestReportsCount"/> property.
		/// </summary>
		private int _slowestReportsCount;

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsMonitoringProfile"/> class.
		/// </summary>
		public SsrsMonitoringProfile()
		{
			// The three "top N" lists share this default of 25. Polling is 30 seconds and
			// retrieval is capped at 60 seconds.
			const int DefaultCount = 25;

			// set the most frequent / slowest reports
			MostFrequentReportsCount = SlowestReportsCount = DefaultCount;

			MostActiveUsersCount = DefaultCount;
			PollingIntervalInSeconds = 30;
			MaxSecondsToRetrieveData = 60;
		}

		#region MostActiveUsersCount

		/// <summary>
		/// Gets or sets the Most Active Users Count value.
		/// </summary>
		/// <value>The Most Active Users Count value.</value>
		[DisplayName("SSRS Monitoring Console - Most Active Users Count")]
		[Description("The number of users to show in the Most Active Users chart.")]
		public int MostActiveUsersCount
		{
			get
			{
				return _mostActiveUsersCount;
			}
			set
			{
				// Assigning the same value again raises no event. This keeps bound views from
				// refreshing or looping.
				if (_mostActiveUsersCount == value)
				{
					return;
				}
				_mostActiveUsersCount = value;
				// The name string must match the property name exactly, or bindings will not see
				// the change.
				RaisePropertyChanged("MostActiveUsersCount");
			}
		}

		#endregion

		#region MostFrequentReportsCount

		/// <summary>
		/// Gets or sets the Most Frequent Reports Count value.
		/// </summary>
		/// <value>The Most Frequent Reports Count value.</value>
		[DisplayName("SSRS Monitoring Console - Most Frequent Reports Count")]
		[Description("The number of most frequent reports to show in the Report Averages table and Most Frequently Executed reports chart.")]
		public int MostFrequentReportsCount
		{
			get
			{
				return _mostFrequentReportsCount;
			}
			set
			{
				if (_mostFrequentReportsCount == value)
				{
					return;
				}
				_mostFrequentReportsCount = value;
				RaisePropertyChanged("MostFrequentReportsCount");
			}
		}

		#endregion

		#region PollingIntervalInSeconds

		/// <summary>
		/// Gets or sets the Polling Interval value.
		/// </summary>
		/// <value>The Polling Interval value.</value>
		[DisplayName("SSRS Monitoring Console - Refresh Interval")]
		[Description("The number of minimum number of seconds to update all data within BI xPress Server.")]
		public int PollingIntervalInSeconds
		{
			get
			{
				return _pollingIntervalInSeconds;
			}
			set
			{
				// The value is not range-checked, so zero or a negative interval is stored as
				// given.
				if (_pollingIntervalInSeconds == value)
				{
					return;
				}

				_pollingIntervalInSeconds = value;
				RaisePropertyChanged("PollingIntervalInSeconds");
			}
		}

		#endregion

		#region SlowestReportsCount

		/// <summary>
		/// Gets or sets the Slowest Reports Count value.
		/// </summary>
		/// <value>The Slowest Reports Count value.</value>
		[DisplayName("SSRS Monitoring Console - Longest Running Reports Count")]
		[Description("The number of reports to show in the Longest Running Reports chart.")]
		public int SlowestReportsCount
		{
			get
			{
				return _slowestReportsCount;
			}
			set
			{
				if (_slowestReportsCount == value)
				{
					return;
				}
				_slowestReportsCount = value;
				RaisePropertyChanged("SlowestReportsCount");
			}
		}

		#endregion

		#region ConnectToServerMessage

		/// <summary>
		/// Gets or sets the Connect To Server Message value.
		/// </summary>
		/// <value>The Connect To Server Message value.</value>
		[ExcludeSetting]
		public ConnectToServerMessage ConnectToServerMessage
		{
			get
			{
				return _connectToServerMessage;
			}
			set
			{
				// This compares references unless the message type overloads ==. A different
				// instance with equal content still raises the event.
				if (_connectToServerMessage == value)
				{
					return;
				}
				_connectToServerMessage = value;
				RaisePropertyChanged("ConnectToServerMessage");
			}
		}

		#endregion

		#region MaxSecondsToRetrieveData

		/// <summary>
		/// Gets or sets the Max Seconds to Retrieve Data value.
		/// </summary>
		/// <value>The Max Seconds to Retrieve Data value.</value>
		[DisplayName("SSRS Monitoring Console - Maximum Seconds to Retrieve Data")]
		[Description("The maximum number of seconds to allow the system to retrieve report data.  " +
			"This setting becomes more usefull when accessing a database with large amounts of data " +
			"and you want to limit the amount of time a query executes on the database.")]
		public int MaxSecondsToRetrieveData
		{
			get
			{
				return _maxSecondsToRetrieveData;
			}
			set
			{
				if (_maxSecondsToRetrieveData == value)
				{
					return;
				}
				_maxSecondsToRetrieveData = value;
				RaisePropertyChanged("MaxSecondsToRetrieveData");
			}
		}

		#endregion

		#region Implementation of INotifyPropertyChanged

		/// <summary>
		/// Occurs when a property value changes.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Raises the property changed.
		/// </summary>
		/// <param name="propertyName">Name of the property.</param>
		private void RaisePropertyChanged(string propertyName)
		{
			// Copying the handler to a local first means a subscriber that detaches between the
			// null check and the call cannot cause a NullReferenceException.
			PropertyChangedEventHandler handler = PropertyChanged;

			var args = new PropertyChangedEventArgs(propertyName);

			if (handler != null)
			{
				handler(this, args);
			}
		}

		#endregion

	}

}
