using GarbeNix.Common.Serialization;
using System.ComponentModel;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Represents an arbitrarily defined annotation associated with some target.
	/// </summary>
	public interface IAnnotation : IXElementSerializable, INotifyPropertyChanged
	{
		/// <summary>
		/// The type of annotation represented by this value.
		/// </summary>
		IAnnotationType AnnotationType { get; set; }

		/// <summary>
		/// The content of this annotation. The meaning of which will be dictated by test administration and the AnnotationType.
		/// </summary>
		string AnnotationContent { get; set; }

		/// <summary>
		/// Returns an equivalent instance of this annotation that should not reference the same object.
		/// </summary>
		IAnnotation Clone();
	}
}
