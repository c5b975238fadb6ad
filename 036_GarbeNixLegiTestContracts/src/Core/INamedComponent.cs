using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Defines a component as having a name and a unique id.
	/// </summary>
	public interface INamedComponent
	{
		/// <summary>
		/// Gets the unique id of this component.
		/// </summary>
		Guid UniqueId { get; }

		/// <summary>
		/// Gets or sets the name of this component.
		/// </summary>
		string Name { get; set; }

		/// <summary>
		/// Gets or sets the previous name of this component if it has been changed. Used to update minimally affected objects.
		/// </summary>
		string OldName { get; set; }

		/// <summary>
		/// Gets a string representation of the type of component.
		/// </summary>
		string ComponentTypeName { get; }

		/// <summary>
		/// Gets or sets whether the name of this component is in editing mode.
		/// </summary>
		bool EditingName { get; set; }
	}
}
