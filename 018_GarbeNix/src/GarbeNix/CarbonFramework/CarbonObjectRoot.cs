#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure.Client;

#endregion

namespace GarbeNix.CarbonFramework
{
	/// <summary>
	/// 
	/// </summary>
	public class CarbonObjectRoot : CarbonObject, ICarbonObjectRoot
	{
		/// <summary>
		/// This stays null until IndexChildObjects runs; until then lookups scan every descendant.
		/// </summary>
		Dictionary<string, ICarbonObject> _index;

		/// <summary>
		/// Initializes a new instance of the <see cref="CarbonObjectRoot"/> class.
		/// </summary>
		/// <param name="objectName">Name of the object.</param>
		/// <param name="objectType">Type of the object.</param>
		/// <param name="originalProviderSetUniqueId">The original providerd set unique id.</param>
		public CarbonObjectRoot(string objectName, string objectType, Guid originalProviderSetUniqueId)
			: base(objectName, objectType)
		{
			OriginalProviderSetUniqueId = originalProviderSetUniqueId;

			// This runs after the base constructor and property setup. An unlicensed caller
			// therefore gets an exception rather than an object.
			ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true); // We shouldn't be here if we are not licensed properly...
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CarbonObjectRoot"/> class.
		/// </summary>
		/// <param name="objectName">Name of the object.</param>
		/// <param name="objectTypeCode">The type code.</param>
		/// <param name="originalProviderSetUniqueId">The original providerd set unique id.</param>
		public CarbonObjectRoot(string objectName, TypeCode objectTypeCode, Guid originalProviderSetUniqueId)
			: this(objectName, objectTypeCode.ToTypeInstance(true), originalProviderSetUniqueId)
		{ }

		/// <summary>
		/// Initializes a new instance of the <see cref="CarbonObjectRoot"/> class.
		/// </summary>
		/// <param name="objectName">Name of the object.</param>
		/// <param name="objectType">Type of the object.</param>
		/// <param name="originalProviderSetUniqueId">The original providerd set unique id.</param>
		public CarbonObjectRoot(string objectName, Type objectType, Guid originalProviderSetUniqueId)
			: this(objectName, objectType == null ? null : objectType.FullName, originalProviderSetUniqueId)
		{ }

		public Guid OriginalProviderSetUniqueId { get; set; }

		/// <summary>
		/// When the index exists, identificationProvider is ignored and a missing key returns null.
		/// Without the index the provider must be non-null, and the first matching descendant wins.
		/// </summary>
		public ICarbonObject GetObjectByKey(string key, IIdentificationProvider identificationProvider)
		{
			if (_index != null)
			{
				ICarbonObject result;
				_index.TryGetValue(key, out result); return result;
			}
			// This is a linear scan that regenerates keys for every descendant on each call.
			return GetAllDescendents().FirstOrDefault(x => identificationProvider.GenerateKey(x) == key);
		}

		public void IndexChildObjects(IIdentificationProvider identificationProvider)
		{
			if (identificationProvider == null)
				throw new ArgumentNullException("identificationProvider");

			// The index is built only once. A later call with a different provider keeps the old
			// keys.
			if (_index != null)
				return;

			var index = new Dictionary<string, ICarbonObject>();
			// Dictionary.Add throws if two descendants generate the same key, in which case the
			// index is left unset.
			foreach (var item in GetAllDescendents())
				index.Add(identificationProvider.GenerateKey(item), item);
			_index = index;
		}
	}
}
