/*
 * Holds one parsed placeholder: a column or variable name in Mapping, its kind in MappingType, and
 * optional default, use and fixed values.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Xml
{
	public class MappingData
	{
		public enum MappingTypeEnum
		{
			Data,
			Variable
		}

		public string Mapping
		{
			get;
			set;
		}

		public MappingData.MappingTypeEnum MappingType
		{
			get;
			set;
		}

		public string DefaultValue
		{
			get;
			set;
		}

		public string UseValue
		{
			get;
			set;
		}

		public string FixedValue
		{
			get;
			set;
		}
	}
}
