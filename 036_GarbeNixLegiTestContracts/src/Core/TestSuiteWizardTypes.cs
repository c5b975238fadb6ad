/*
 * Bit flags, so one wizard can combine kinds: creator plus suite modifier is 1 | 2 = 3.
 */
using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	[Flags]
	public enum TestSuiteWizardTypes
	{
		None = 0,
		TestSuiteCreator = 1,
		TestSuiteModifier = 2,
		TestGroupModifier = 4,
		TestModifier = 8
	}
}
