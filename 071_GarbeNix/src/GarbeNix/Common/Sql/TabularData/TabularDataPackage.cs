using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;

namespace GarbeNix.Common.Sql.TabularData
{
	/// <summary>
	/// DataContract for a revision of an object that is composed of tabular data.
	/// </summary>
	[Serializable]
	[DataContract]
	public class TabularDataPackage
	{
		private IList<TabularDataResource> _resources;

		/// <summary>
		/// Initializes a new instance of the <see cref="TabularDataPackage"/> class.
		/// </summary>
		public TabularDataPackage()
		{
			_resources = new List<TabularDataResource>();
		}

		#region Public Properties

		[DataMember(Name = "description")]
		public string Description { get; set; }

		/// <summary>
		///  The json file name from which this revision was loaded
		/// </summary>
		public string FilePath { get; set; }

		[DataMember(Name = "name")]
		public string Name { get; set; }

		[DataMember(Name = "resources")]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Needs public setter for DataContractJsonSerializer")]
		public IList<TabularDataResource> Resources
		{
			get => _resources;
			set
			{
				// A null assignment is ignored so that Resources is never null. Assigning copies
				// the items into a new list, and later changes to the passed list are not seen.
				if (value == null) return;
				// Clearing the old list also empties any reference that callers still hold to it.
				var copy = new List<TabularDataResource>(value);
				_resources?.Clear();
				_resources = copy;
			}
		}

		[DataMember(Name = "title")]
		public string Title { get; set; }
		#endregion
	}
}
