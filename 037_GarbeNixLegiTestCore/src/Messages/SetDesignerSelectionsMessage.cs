/*
 * Message carrying a container test object and a test object for designer selection. Both are
 * stored as given, and null is not rejected.
 */
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Messages
{
	public class SetDesignerSelectionsMessage
	{
		private readonly ITestObject _container;
		private readonly ITestObject _testObject;

		public SetDesignerSelectionsMessage(ITestObject container, ITestObject testObject)
		{
			_container = container;
			_testObject = testObject;
		}

		public ITestObject Container
		{
			get
			{
				return _container;
			}
		}

		public ITestObject TestObject
		{
			get
			{
				return _testObject;
			}
		}
	}
}
