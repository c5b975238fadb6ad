/*
 * Bit flags that can be combined for machine, user, hardware and domain fields, with None as 0.
 */
using System;

namespace GarbeNix.Common.SoftSecure
{
	[Flags]
	public enum EnforcedFields
	{
		None = 0,
		MachineName = 0x01,
		UserName = 0x02,
		HardwareId = 0x04,
		Domain = 0x08
	}
}
