/*
 * Holds one address result as twenty-seven mutable fields, one per property, and builds instances
 * from a top-level AddressVerification.AddressResultItem through the internal factory CreateFrom,
 * which copies every property by name one to one. Code outside the assembly can read and set each
 * property but cannot call the factory, so it gets records only from code inside the assembly or
 * by filling one field by field. The file also declares a small attribute in the top-level
 * AddressVerification namespace that keeps no data.
 */
namespace GarbeNix.Common.AddressVerification
{
	public class AddressRecord
	{
		// Fields
		private char actionCode;
		private string addOnHigh;
		private string addOnLow;
		private char baseAlternateCode;
		private string carrierRoute;
		private string congressionalDistrict;
		private char copyrightDetailCode;
		private string countyNumber;
		private string financeCode;
		private string firmOrBuildingName;
		private char lacsConvertedStatus;
		private string lastLine;
		private string postDirection;
		private string preDirection;
		private char primaryEvenOddCode;
		/// <summary>
		/// The range bounds are kept as strings rather than numbers, so any ordering or comparison
		/// a caller does on them is textual unless the caller parses them first.
		/// </summary>
		private string primaryHighRange;
		private string primaryLowRange;
		private char recordType;
		private char secondaryEvenOddCode;
		private string secondaryHighRange;
		private string secondaryLowRange;
		private string secondaryUnit;
		private string streetName;
		private string suffix;
		private string updateKeyNumber;
		private string urbanization;
		private string zipCode;
		/// <summary>
		/// A record made with this constructor holds '\0' in each char property and null in each
		/// string property until a setter or CreateFrom assigns a value.
		/// </summary>
		public AddressRecord ()
		{
		}
		public char ActionCode
		{
			get
			{
				return this.actionCode;
			}
			set
			{
				this.actionCode = value;
			}
		}
		public string AddOnHigh
		{
			get
			{
				return this.addOnHigh;
			}
			set
			{
				this.addOnHigh = value;
			}
		}
		public string AddOnLow
		{
			get
			{
				return this.addOnLow;
			}
			set
			{
				this.addOnLow = value;
			}
		}
		public char BaseAlternateCode
		{
			get
			{
				return this.baseAlternateCode;
			}
			set
			{
				this.baseAlternateCode = value;
			}
		}
		public string CarrierRoute
		{
			get
			{
				return this.carrierRoute;
			}
			set
			{
				this.carrierRoute = value;
			}
		}
		public string CongressionalDistrict
		{
			get
			{
				return this.congressionalDistrict;
			}
			set
			{
				this.congressionalDistrict = value;
			}
		}
		public char CopyrightDetailCode
		{
			get
			{
				return this.copyrightDetailCode;
			}
			set
			{
				this.copyrightDetailCode = value;
			}
		}
		public string CountyNumber
		{
			get
			{
				return this.countyNumber;
			}
			set
			{
				this.countyNumber = value;
			}
		}
		public string FinanceCode
		{
			get
			{
				return this.financeCode;
			}
			set
			{
				this.financeCode = value;
			}
		}
		public string FirmOrBuildingName
		{
			get
			{
				return this.firmOrBuildingName;
			}
			set
			{
				this.firmOrBuildingName = value;
			}
		}
		public char LACSConvertedStatus
		{
			get
			{
				return this.lacsConvertedStatus;
			}
			set
			{
				this.lacsConvertedStatus = value;
			}
		}
		public string LastLine
		{
			get
			{
				return this.lastLine;
			}
			set
			{
				this.lastLine = value;
			}
		}
		public string PostDirection
		{
			get
			{
				return this.postDirection;
			}
			set
			{
				this.postDirection = value;
			}
		}
		public string PreDirection
		{
			get
			{
				return this.preDirection;
			}
			set
			{
				this.preDirection = value;
			}
		}
		public char PrimaryEvenOddCode
		{
			get
			{
				return this.primaryEvenOddCode;
			}
			set
			{
				this.primaryEvenOddCode = value;
			}
		}
		public string PrimaryHighRange
		{
			get
			{
				return this.primaryHighRange;
			}
			set
			{
				this.primaryHighRange = value;
			}
		}
		public string PrimaryLowRange
		{
			get
			{
				return this.primaryLowRange;
			}
			set
			{
				this.primaryLowRange = value;
			}
		}
		public char RecordType
		{
			get
			{
				return this.recordType;
			}
			set
			{
				this.recordType = value;
			}
		}
		public char SecondaryEvenOddCode
		{
			get
			{
				return this.secondaryEvenOddCode;
			}
			set
			{
				this.secondaryEvenOddCode = value;
			}
		}
		public string SecondaryHighRange
		{
			get
			{
				return this.secondaryHighRange;
			}
			set
			{
				this.secondaryHighRange = value;
			}
		}
		public string SecondaryLowRange
		{
			get
			{
				return this.secondaryLowRange;
			}
			set
			{
				this.secondaryLowRange = value;
			}
		}
		public string SecondaryUnit
		{
			get
			{
				return this.secondaryUnit;
			}
			set
			{
				this.secondaryUnit = value;
			}
		}
		public string StreetName
		{
			get
			{
				return this.streetName;
			}
			set
			{
				this.streetName = value;
			}
		}
		public string Suffix
		{
			get
			{
				return this.suffix;
			}
			set
			{
				this.suffix = value;
			}
		}
		public string UpdateKeyNumber
		{
			get
			{
				return this.updateKeyNumber;
			}
			set
			{
				this.updateKeyNumber = value;
			}
		}
		public string Urbanization
		{
			get
			{
				return this.urbanization;
			}
			set
			{
				this.urbanization = value;
			}
		}
		public string ZipCode
		{
			get
			{
				return this.zipCode;
			}
			set
			{
				this.zipCode = value;
			}
		}
		/// <summary>
		/// The object initializer runs the constructor first, then each setter in the listed order,
		/// and string values are assigned by reference, which is harmless because .NET strings are
		/// immutable. A property added to this class stays at its default unless a matching line is
		/// added here. The global:: prefix is needed because inside GarbeNix.Common the bare name
		/// AddressVerification would resolve to GarbeNix.Common.AddressVerification, not the
		/// top-level namespace that declares AddressResultItem.
		/// </summary>
		internal static AddressRecord CreateFrom (global::AddressVerification.AddressResultItem addr)
		{
			// A null item throws ArgumentException with "addr" passed as the message text, so
			// callers catching by type must catch ArgumentException itself.
			if (addr == null)
			{
				throw new System.ArgumentException ("addr");
			}
			return new AddressRecord
			{
				ActionCode = addr.ActionCode,
				AddOnHigh = addr.AddOnHigh,
				AddOnLow = addr.AddOnLow,
				BaseAlternateCode = addr.BaseAlternateCode,
				CarrierRoute = addr.CarrierRoute,
				CongressionalDistrict = addr.CongressionalDistrict,
				CopyrightDetailCode = addr.CopyrightDetailCode,
				CountyNumber = addr.CountyNumber,
				FinanceCode = addr.FinanceCode,
				FirmOrBuildingName = addr.FirmOrBuildingName,
				LACSConvertedStatus = addr.LACSConvertedStatus,
				LastLine = addr.LastLine,
				PostDirection = addr.PostDirection,
				PreDirection = addr.PreDirection,
				PrimaryEvenOddCode = addr.PrimaryEvenOddCode,
				PrimaryHighRange = addr.PrimaryHighRange,
				PrimaryLowRange = addr.PrimaryLowRange,
				RecordType = addr.RecordType,
				SecondaryEvenOddCode = addr.SecondaryEvenOddCode,
				SecondaryHighRange = addr.SecondaryHighRange,
				SecondaryLowRange = addr.SecondaryLowRange,
				SecondaryUnit = addr.SecondaryUnit,
				StreetName = addr.StreetName,
				Suffix = addr.Suffix,
				UpdateKeyNumber = addr.UpdateKeyNumber,
				Urbanization = addr.Urbanization,
				ZipCode = addr.ZipCode
			};
		}
	}
}
namespace AddressVerification
{
using System;
/// <summary>
/// The constructor discards its string and the class declares no fields or AttributeUsage, so
/// applying it attaches a marker that exposes no readable value.
/// </summary>
internal class AssemblyInfoAttribute : System.Attribute
{
	public AssemblyInfoAttribute(string str)
	{
	}
}
}
