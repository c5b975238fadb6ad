namespace GarbeNix.Common.Providers.Ssrs {
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using Models;

	/// <summary>
	/// Background worker to load all Reports metadata from a webserver
	/// </summary>
	public sealed class ReportItemsBackgroundWorker : BackgroundWorker {
		/// <summary>
		/// Gets or sets WebserverUri.
		/// </summary>
		public Uri WebserverUri { get; set; }

		/// <summary>
		/// Gets or sets the property for determining whether this background worker is being used in the left or right panel
		/// </summary>
		public bool IsLeft { get; set; }

		/// <summary>
		/// Gets or sets the reports 
		/// </summary>
		public IEnumerable<ReportMetadata> ReportMetadata { get; set; }
	}
}
