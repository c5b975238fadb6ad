namespace GarbeNix.Common.Wrappers
{
	using System;

	/// <summary>
	/// Class used to store variable values.
	/// </summary>
	public class VariableLog
	{
		/// <summary>
		/// Gets or sets the execution id.
		/// </summary>
		/// <value>
		/// The execution id.
		/// </value>
		public Guid ExecutionId { get; set; }

		/// <summary>
		/// Gets or sets the log date time.
		/// </summary>
		/// <value>
		/// The log date time.
		/// </value>
		public DateTime? LogDateTime { get; set; }

		/// <summary>
		/// Gets or sets the log id.
		/// </summary>
		/// <value>
		/// The log id.
		/// </value>
		public long LogId { get; set; }

		/// <summary>
		/// Gets or sets the source id.
		/// </summary>
		/// <value>
		/// The source id.
		/// </value>
		public Guid? SourceId { get; set; }

		/// <summary>
		/// Gets or sets the name of the variable.
		/// </summary>
		/// <value>
		/// The name of the variable.
		/// </value>
		public string VariableName { get; set; }

		/// <summary>
		/// Gets or sets the variable value.
		/// </summary>
		/// <value>
		/// The variable value.
		/// </value>
		public string VariableValue { get; set; }
	}
}
