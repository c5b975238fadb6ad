namespace GarbeNix.UI.DisplayElements {
	/// <summary>
	/// Text styles for labels, ordered from the most emphasized to Normal. Custom defers to the
	/// font field.
	/// </summary>
	public enum UILabelType {
		/// <summary>Label's text appears emphasized, slightly larger than normal.</summary>
		MainInstruction = 0
		/// <summary>Label's text appears slightly emphasized, chosen for standard emphasized instructional text.</summary>
		, Instruction = 1
		/// <summary>Label's text appears slightly emphasized.</summary>
		, Emphasized = 2
		/// <summary>Label's text appears in the normal control window font.</summary>
		, Normal = 3
		/// <summary>Label's text appearance is determined by the font field.</summary>
		, Custom = 4
	}
}
