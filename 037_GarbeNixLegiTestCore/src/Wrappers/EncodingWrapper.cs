using System.Text;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// A wrapper for encoding
	/// </summary>
	public class EncodingWrapper : ItemWrapper<EncodingInfo>
	{
		/// <summary>
		/// Constructor for an encoding wrapper.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// encoding is a null reference (Nothing in Visual Basic). or
		/// text is a null reference (Nothing in Visual Basic).</exception>
		/// <param name="encoding">The encoding.</param>
		public EncodingWrapper(EncodingInfo encoding)
			: base(encoding, encoding?.DisplayName)
		{
		}
	}
}
