/*
 * Abstract base that records a type name, set once at construction and exposed read-only,
 * alongside the field indexes handed to ColumnComparer.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	[Localizable(false)]
	public abstract class NativeTypeColumnComparer : ColumnComparer
	{
		private readonly string m_TypeName;

		protected NativeTypeColumnComparer(
			int sourceFieldIndex,
			int targetFieldIndex,
			string typeName)
			: base(sourceFieldIndex, targetFieldIndex)
		{
			m_TypeName = typeName;
		}

		public string TypeName
		{
			get { return m_TypeName; }
		}
	}
}
