/*
 * Lists the kinds of test object, with Unknown as the default value zero.
 */
using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public enum TestObjectType
	{
		Unknown,
		TestSuite,
		TestGroup,
		Test,
		Action,
		Assert,
		Assembly,
		Asset,
		ExecutionTrack
	}
}
