namespace GarbeNix.DataGeneration.EventArguments
{
	using System;

	/// <summary>
	///    Stores details about a <see cref="DataGenerator" /> status change.
	/// </summary>
	public sealed class DataGenerationProgressEventArgs : EventArgs
	{
		/// <summary>
		///    Initializes a new instance of the <see cref="DataGenerationProgressEventArgs" /> object.
		/// </summary>
		/// <param name="statusMessage">
		///    The status message.
		/// </param>
		/// <param name="percentComplete">
		///    The percent complete.
		/// </param>
		public DataGenerationProgressEventArgs(string statusMessage, int percentComplete)
		{
			StatusMessage = statusMessage;
			PercentComplete = percentComplete;
		}

		/// <summary>
		///    Gets the percent complete.
		/// </summary>
		public int PercentComplete { get; private set; }

		/// <summary>
		///    Gets the status message.
		/// </summary>
		public string StatusMessage { get; private set; }
	} // DataGenerationProgressEventArgs
} // GarbeNix.DataGeneration.EventArguments
