namespace GarbeNix.DocumentGen
{
	/// <summary>
	/// Specifies the core types of document objects.
	/// </summary>
	/// <seealso cref="DocumentObject.ObjectType"/>
	public enum DocumentObjectType
	{
		/// <summary>
		/// A code segment object.
		/// </summary>
		CodeSegment,

		/// <summary>
		/// A document object.
		/// </summary>
		Document,

		/// <summary>
		/// A list object.
		/// </summary>
		List,

		/// <summary>
		/// A list item object.
		/// </summary>
		ListItem,

		/// <summary>
		/// A paragraph object.
		/// </summary>
		Paragraph,

		/// <summary>
		/// A table object.
		/// </summary>
		Table,

		/// <summary>
		/// A table data cell object.
		/// </summary>
		TableDataCell,

		/// <summary>
		/// A table data row object.
		/// </summary>
		TableDataRow,

		/// <summary>
		/// A table header cell object.
		/// </summary>
		TableHeaderCell,

		/// <summary>
		/// A table header row object.
		/// </summary>
		TableHeaderRow,

		/// <summary>
		/// A table of contents object.
		/// </summary>
		TableOfContents,

		/// <summary>
		/// A topic object.
		/// </summary>
		Topic,

		/// <summary>
		/// A topic link object.
		/// </summary>
		TopicLink,

		/// <summary>
		/// A header object.
		/// </summary>
		Header,

		/// <summary>
		/// An image object.
		/// </summary>
		Image,

		/// <summary>
		/// A placeholder object.
		/// </summary>
		Placeholder,
	}
}
