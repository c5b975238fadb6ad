/*
 * Finds a source object's counterpart in another container by building a backslash-separated key
 * from the object's ancestry and asking the container to look that key up. Each generated key is
 * cached in the object's MetaProperties under "Key".
 */
using System;
using System.Diagnostics.CodeAnalysis;

using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
	#region DefaultIdentificationProvider

	public sealed class DefaultIdentificationProvider : IIdentificationProvider
	{
		#region Public Methods

		#region IIdentificationProvider

		public ICarbonObject FindEquivalentObject(ICarbonObject source, ICarbonObjectRoot targetContainer)
		{
			if(source == null)
			{
				throw new ArgumentNullException("source");
			}

			if(targetContainer == null)
			{
				throw new ArgumentNullException("targetContainer");
			}

			return targetContainer.GetObjectByKey(GenerateKey(source), this);
		}

		public string GenerateKey(ICarbonObject @object)
		{
			if(@object == null)
			{
				throw new ArgumentNullException("object");
			}

			string key;

			// A cached key returns at once, which also ends the recursion up the parent chain.
			if(@object.MetaProperties.TryGetString("Key", out key))
			{
				return key;
			}

			var subKey = @object.GetUniqueName();

			// A root gets an empty key, so a child named "A" of a root gets "" + "\\" + "A" =
			// "\A"; the recursion also caches a key on every ancestor.
			key = (@object.Parent != null) ? (GenerateKey(@object.Parent) + "\\" + subKey) : string.Empty;
			@object.MetaProperties.Set("Key", key);

			return key;
		}
		#endregion

		#endregion
	}

	#endregion
}
