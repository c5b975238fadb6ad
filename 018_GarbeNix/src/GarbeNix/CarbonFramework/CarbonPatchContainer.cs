#region Using Directives

using System;

#endregion

namespace GarbeNix.CarbonFramework
{
	/// <summary>
	/// Contains a patch value along with checksums for it's source and target.
	/// </summary>
	public class CarbonPatchContainer
	{
		private CarbonPatchObject _patch;

		/// <summary>
		/// Initializes a new instance of the <see cref="CarbonPatchContainer"/> class.
		/// </summary>
		/// <param name="patch">The patch.</param>
		/// <param name="sourceTreeChecksum">The source tree checksum.</param>
		/// <param name="targetTreeChecksum">The target tree checksum.</param>
		public CarbonPatchContainer(CarbonPatchObject patch, long sourceTreeChecksum, long targetTreeChecksum)
		{
			// ReferenceEquals avoids any overloaded equality operator on CarbonPatchObject when
			// the patch is checked against null.
			if (ReferenceEquals(patch, null))
				throw new ArgumentNullException("patch");

			// The checksums are stored as given. Comparing them against actual trees is left to
			// the code that applies the patch.
			TargetTreeChecksum = targetTreeChecksum;
			SourceTreeChecksum = sourceTreeChecksum;
			Patch = patch;
		}

		/// <summary>
		/// Gets or sets the patch.
		/// </summary>
		/// <value>The patch.</value>
		public CarbonPatchObject Patch
		{
			get { return _patch; }
			private set { _patch = value; }
		}

		/// <summary>
		/// Gets or sets the source tree checksum.
		/// </summary>
		/// <value>The source tree checksum.</value>
		public long SourceTreeChecksum { get; private set; }

		/// <summary>
		/// Gets or sets the target tree checksum.
		/// </summary>
		/// <value>The target tree checksum.</value>
		public long TargetTreeChecksum { get; private set; }
	}
}
