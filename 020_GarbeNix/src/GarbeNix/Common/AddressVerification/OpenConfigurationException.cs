/*
 * Defines a serializable exception carrying the same open, error and file codes, diagnostics and
 * file name as AmsConfiguration, with its message stored in Exception.Message.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.Common.AddressVerification
{
	#region OpenConfigurationException

	[Serializable()]
	public class OpenConfigurationException : System.Exception
	{
		// ctors
		public OpenConfigurationException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Only the base exception state is restored here; the five properties are not read
			// from info, so they hold 0 or null after this constructor.
			return;
		}

		public OpenConfigurationException(string message, int openCode, string diagnostics, int errorCode, int fileCode, string fileName)
			: base(message)
		{
			this.OpenCode = openCode;
			this.ErrorCode = errorCode;
			this.Diagnostics = diagnostics;
			this.FileCode = fileCode;
			this.FileName = fileName;

			return;
		}

		// Properties
		public int OpenCode
		{
			get;
			set;
		}

		public string Diagnostics
		{
			get;
			set;
		}

		public int ErrorCode
		{
			get;
			set;
		}

		public int FileCode
		{
			get;
			set;
		}

		public string FileName
		{
			get;
			set;
		}
	}

	#endregion OpenConfigurationException
}
