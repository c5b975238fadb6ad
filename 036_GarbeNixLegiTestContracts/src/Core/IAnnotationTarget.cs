namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Defines an entity which has a collection of user defined annotations.
	/// </summary>
	public interface IAnnotationTarget : INamedComponent
	{
		/// <summary>
		/// The collection of annotations for this target.
		/// </summary>
		INotifiableList<IAnnotation> Annotations { get; }
	}
}
