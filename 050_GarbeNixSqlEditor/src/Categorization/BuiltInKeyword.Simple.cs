using System;
using System.Collections.Generic;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Categorization
{
	#region BuiltInKeyword
	/// <summary>
	/// A built in keyword known to the editor, with its description and parameters.
	/// </summary>
	public class BuiltInKeyword
	{
		#region Constructors (1)

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="name"></param>
		/// <param name="type"></param>
		public BuiltInKeyword(string name, TokenWordType type)
		{
			// Null is rejected because Name becomes the key the entry is filed under.
			if (name == null)
			{
				throw new ArgumentNullException("name");
			}

			Name = name;
			TokenType = type;
			// Parameters starts empty rather than null, so entries add names in signature order;
			// PlainDescription stays null until assigned.
			Parameters = new List<string>();
		}

		#endregion Constructors

		#region Properties (4)

		public string PlainDescription { get; set; }

		public string Name { get; set; }

		public TokenWordType TokenType { get; set; }
		/// <summary>
		/// The parameters for this specific keyword
		/// </summary>
		public List<string> Parameters { get; set; }

		#endregion Properties
	}
	#endregion
}
