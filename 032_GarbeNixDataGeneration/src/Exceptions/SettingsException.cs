/*
 * Supplies a sealed, serializable exception for settings problems, with the usual empty, message
 * and inner-exception constructors.
 */
namespace GarbeNix.DataGeneration.Exceptions
{
	using System;
	using System.Runtime.Serialization;

	[Serializable]
	public sealed class SettingsException : Exception
	{
		public SettingsException()
		{}

		public SettingsException(string message)
			: base(message)
		{}

		public SettingsException(string message, Exception innerException)
			: base(message, innerException)
		{}

		/// <summary>
		/// Rebuilds the exception from serialized data; kept private since the class is sealed.
		/// </summary>
		private SettingsException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{}
	} // SettingsException
} // GarbeNix.DataGeneration.Exceptions
