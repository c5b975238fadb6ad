/*
 * Holds eight values given to its constructor, three integer codes, an error message, diagnostics,
 * a file name and two key strings, in mutable properties with no checks, so any of them can be
 * read or overwritten after construction.
 */
namespace GarbeNix.Common.AddressVerification
{
	public class AmsConfiguration
	{
		// Fields
		private int openCode;
		private string errorMessage;
		private string diagnostics;
		private int errorCode;
		private int fileCode;
		private string fileName;
		private string dpvKey;
		private string llkKey;

		/// <summary>
		/// Assigns through the setters rather than the fields, so any check later added to a setter
		/// also runs at construction; nulls and any integer values pass through unchanged.
		/// </summary>
		public AmsConfiguration(int openCode, string errorMessage, string diagnostics, int errorCode, int fileCode, string fileName, string dpvKey, string llkKey)
		{
			this.OpenCode = openCode;
			this.ErrorMessage = errorMessage;
			this.ErrorCode = errorCode;
			this.Diagnostics = diagnostics;
			this.FileCode = fileCode;
			this.FileName = fileName;
			this.DpvKey = dpvKey;
			this.LlkKey = llkKey;
		}

		public int OpenCode
		{
			get
			{
				return this.openCode;
			}
			set
			{
				this.openCode = value;
			}
		}

		public string ErrorMessage
		{
			get
			{
				return this.errorMessage;
			}
			set
			{
				this.errorMessage = value;
			}
		}

		public string Diagnostics
		{
			get
			{
				return this.diagnostics;
			}
			set
			{
				this.diagnostics = value;
			}
		}

		public int ErrorCode
		{
			get
			{
				return this.errorCode;
			}
			set
			{
				this.errorCode = value;
			}
		}

		public int FileCode
		{
			get
			{
				return this.fileCode;
			}
			set
			{
				this.fileCode = value;
			}
		}

		public string FileName
		{
			get
			{
				return this.fileName;
			}
			set
			{
				this.fileName = value;
			}
		}

		public string DpvKey
		{
			get
			{
				return this.dpvKey;
			}
			set
			{
				this.dpvKey = value;
			}
		}

		public string LlkKey
		{
			get
			{
				return this.llkKey;
			}
			set
			{
				this.llkKey = value;
			}
		}
	}
}
