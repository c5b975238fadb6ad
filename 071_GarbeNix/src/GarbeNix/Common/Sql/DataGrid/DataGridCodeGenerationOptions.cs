namespace GarbeNix.Common.Sql.DataGrid
{
	/// <summary>
	/// The DataGridView Code Generator Options
	/// </summary>
	public class DataGridCodeGenerationOptions
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DataGridCodeGenerationOptions"/> class.
		/// </summary>
		public DataGridCodeGenerationOptions()
		{
		}

		/// <summary>
		/// Gets or sets the name of the class.
		/// </summary>
		/// <value>
		/// The name of the class.
		/// </value>
		public string ClassName { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether [generate collection class].
		/// </summary>
		/// <value>
		///   <c>true</c> if [generate collection class]; otherwise, <c>false</c>.
		/// </value>
		public bool GenerateCollectionClass { get; set; }

		/// <summary>
		/// Gets or sets the language.
		/// </summary>
		/// <value>
		/// The language.
		/// </value>
		public ClassLanguageSelection Language { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="DataGridCodeGenerationOptions"/> is mutable.
		/// </summary>
		/// <value>
		///   <c>true</c> if mutable; otherwise, <c>false</c>.
		/// </value>
		public bool Mutable { get; set; }

		/// <summary>
		/// Gets or sets the namespace.
		/// </summary>
		/// <value>
		/// The namespace.
		/// </value>
		public string Namespace { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether [use ordinals].
		/// </summary>
		/// <value>
		///   <c>true</c> if [use ordinals]; otherwise, <c>false</c>.
		/// </value>
		public bool UseOrdinals { get; set; }
	}
}
