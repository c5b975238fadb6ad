using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Wrappers
{
	/// <summary>
	/// Class for TestElementSourceItem.
	/// </summary>
	public class TestElementSourceItem
	{
		private readonly ITestObject sourceTestObject;
		private readonly string optionTitle;
		private readonly string generatedResourceName;

		/// <summary>
		/// Initializes a new instance of the <see cref="TestElementSourceItem" /> class.
		/// </summary>
		/// <param name="sourceTestObject">The source test object.</param>
		/// <param name="optionTitle">The option title.</param>
		/// <param name="generatedResourceName">Name of the generated resource.</param>
		/// <exception cref="System.ArgumentNullException">
		/// <paramref name="sourceTestObject" /> is a null reference (Nothing in Visual Basic), or <paramref name="optionTitle" /> is a null reference (Nothing in Visual Basic), or <paramref name="generatedResourceName" /> is a null reference (Nothing in Visual Basic).
		/// </exception>
		public TestElementSourceItem(ITestObject sourceTestObject, string optionTitle, string generatedResourceName)
		{
			// All three arguments must be present and the two strings must not be blank, so the
			// titles and names shown in pick lists are never empty.
			if (sourceTestObject == null)
			{
				throw new ArgumentNullException("sourceTestObject");
			}

			if (string.IsNullOrWhiteSpace(optionTitle))
			{
				throw new ArgumentNullException("optionTitle");
			}

			if (string.IsNullOrWhiteSpace(generatedResourceName))
			{
				throw new ArgumentNullException("generatedResourceName");
			}

			// The fields are read-only, so an item stays tied to one test object for its whole
			// life.
			this.sourceTestObject = sourceTestObject;
			this.optionTitle = optionTitle;
			this.generatedResourceName = generatedResourceName;
		}

		/// <summary>
		/// Gets the source test object.
		/// </summary>
		/// <value>The source test object.</value>
		public ITestObject SourceTestObject
		{
			get
			{
				return this.sourceTestObject;
			}
		}

		/// <summary>
		/// Gets the option title.
		/// </summary>
		/// <value>The option title.</value>
		public string OptionTitle
		{
			get
			{
				return this.optionTitle;
			}
		}

		/// <summary>
		/// Gets the name of the source.
		/// </summary>
		/// <value>The name of the source.</value>
		public string SourceName
		{
			get
			{
				// These values are read from the test object on each call, so a rename or move
				// shows up without making a new item.
				return this.SourceTestObject.Name;
			}
		}

		/// <summary>
		/// Gets the type of the source component.
		/// </summary>
		/// <value>The type of the source component.</value>
		public string SourceComponentTypeName
		{
			get
			{
				return this.SourceTestObject.ComponentTypeName;
			}
		}

		/// <summary>
		/// Gets the source descriptive path.
		/// </summary>
		/// <value>The source descriptive path.</value>
		public string SourceDescriptivePath
		{
			get
			{
				// The path is rebuilt on every read, which can cost more than the plain name
				// lookups above.
				return this.SourceTestObject.GetDescriptivePath();
			}
		}

		/// <summary>
		/// Gets the name of the generated resource.
		/// </summary>
		/// <value>The name of the generated resource.</value>
		public string GeneratedResourceName
		{
			get
			{
				return this.generatedResourceName;
			}
		}
	}
}
