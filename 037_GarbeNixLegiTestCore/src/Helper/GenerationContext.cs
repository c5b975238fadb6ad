using System;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Elements;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// Provides an implementation of the <see cref="IGenerationContext"/> interface.
	/// </summary>
	public class GenerationContext : IGenerationContext
	{
		/// <summary>
		/// Fixed at construction and never null, as the constructor rejects null.
		/// </summary>
		private readonly ITestResources testResources;

		/// <summary>
		/// Initializes a new instance of the <see cref="GenerationContext"/> class.
		/// </summary>
		/// <param name="testResources">The test resources.</param>
		/// <param name="isStatic">if set to <see langword="true" /> this context refers to a method that is declared to be static.</param>
		/// <param name="canAssert">if set to <see langword="true" /> this context allows emission of assertion code.</param>
		public GenerationContext(ITestResources testResources, bool isStatic, bool canAssert)
		{
			// CanAssert is set before validation, but a failed check throws so no instance
			// escapes.
			this.CanAssert = canAssert;
			#region Parameter Validation
			if (testResources == null)
			{
				throw new ArgumentNullException("testResources");
			} 
			#endregion
			this.testResources = testResources;
			this.IsStatic = isStatic;
		}

		#region IGenerationContext Members.

		/// <summary>
		/// Gets the resources used to collect information needed by the test.
		/// </summary>
		/// <value>The test resources.</value>
		public ITestResources TestResources
		{
			get
			{
				return this.testResources;
			}
		}

		/// <summary>
		/// Gets a value indicating whether this generation context represents a static method.
		/// </summary>
		/// <value><c>true</c> if this instance is static; otherwise, <c>false</c>.</value>
		public bool IsStatic { get; private set; }

		/// <summary>
		/// Gets a value indicating whether this generation context will produce code in a method that
		/// is permitted to emit code to assert results.
		/// </summary>
		/// <value><c>true</c> if this instance can assert; otherwise, <c>false</c>.</value>
		public bool CanAssert { get; private set; }

		/// <summary>
		/// Returns a <see cref="IGenerationContext"/> prepared for the Test method.
		/// </summary>
		/// <returns>Generation context.</returns>
		public static IGenerationContext ForTestMethod()
		{
			// Test methods are instance methods and may emit assertions.
			return new GenerationContext(new TestResources(), isStatic: false, canAssert: true);
		}

		/// <summary>
		/// Returns a <see cref="IGenerationContext"/> prepared for the Group method.
		/// </summary>
		/// <returns>Generation context.</returns>
		public static IGenerationContext ForGroupMethod()
		{
			// Group methods are static and must not emit assertion code, and they use group-level
			// resources.
			return new GenerationContext(new GroupTestResources(), isStatic: true, canAssert: false);
		}

		#endregion
	}
}
