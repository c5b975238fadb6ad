using GarbeNix.Common.Serialization;
using System.ComponentModel;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// The definition of a user defined annotation that can be applied to a target.
	/// </summary>
	public interface IAnnotationType : IXElementSerializable, INotifyPropertyChanged
	{
		/// <summary>
		/// Gets or sets the name of this annotation type.
		/// </summary>
		string AnnotationTypeName { get; set; }

		/// <summary>
		/// Gets or sets the description of this annotation.
		/// </summary>
		string AnnotationDescription { get; set; }
	}
}
