using System;
using System.Globalization;
using System.Windows.Controls;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Provides a base class for a node in the <see cref="TestSuiteDesignerViewModel"/> tree
	/// </summary>
	public abstract class TestObjectSupplementalNode : TestSuiteSupplementalNode
	{
		/// <summary>
		/// The constructor never stores null here, but the public setter does not check its value.
		/// </summary>
		private ITestObject testObject;

		/// <summary>
		/// Initializes a new instance of the <see cref="TestObjectSupplementalNode" /> class.
		/// </summary>
		/// <param name="name">The name of this node.</param>
		/// <param name="noun">The plural name of the objects this node displays and formats.</param>
		/// <param name="geometry">The Geometry of this node.</param>
		/// <param name="testObject">The viewing test object for this supplemental node.</param>
		protected TestObjectSupplementalNode(string name, string noun, Geometry geometry, ITestObject testObject)
			: base(name, noun, geometry)
		{
			// GetDescription dereferences TestObject, so a null object is rejected at
			// construction.
			if (testObject == null)
			{
				throw new ArgumentNullException("testObject");
			}

			this.TestObject = testObject;
		}

		/// <summary>
		/// Gets or sets the viewing test object for this supplemental node
		/// </summary>
		public ITestObject TestObject 
		{
			get
			{
				return testObject;
			}

			set
			{
				testObject = value;
			}
		}

		/// <summary>
		/// Gets the description for this supplemental node
		/// </summary>
		/// <param name="testSuite">The test suite the node is in</param>
		/// <returns>The description of this supplemental node</returns>
		public override string GetDescription(ITestSuite testSuite)
		{
			// Argument 0 is the object's path and argument 1 the plural noun, matching the
			// placeholders in the resource name.
			return
				string.Format(
					CultureInfo.CurrentCulture,
					Strings.TestSuiteSupplementalNode_GetDescription_Viewing__1__for___0__,
					this.TestObject.GetDescriptivePath(),
					this.Noun);
		}
	}
}
