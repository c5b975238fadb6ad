/*
 * Settable property bag describing one SSIS parameter, with no validation or change notification.
 */
namespace GarbeNix.Common.Sql.Models
{
	using System;
	using Common.Enums;

	public class SsisParameter
	{
		public string CreationName { get; set; }

		public TypeCode DataType { get; set; }

		public string Description { get; set; }

		public string Id { get; set; }

		public bool IsIncludeInDebugDump { get; set; }

		public bool IsRequired { get; set; }

		public bool IsSensitive { get; set; }

		public string ParameterName { get; set; }

		public SsisParameterType ParameterType { get; set; }

		/// <summary>
		/// Untyped value; nothing here checks it against DataType.
		/// </summary>
		public object Value { get; set; }
	}
}
