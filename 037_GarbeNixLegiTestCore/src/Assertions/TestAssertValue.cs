using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    /// Describes a value that is asserted in a test. 
    /// The name describes the purpose of the value (i.e. Customer ID) and the type contains the full qualified type name of the value (i.e. System.Int32).
    /// </summary>
    public class TestAssertValue : ITestAssertValue
    {
        #region Private Members

        /// <summary>
        /// Holds a reference to the associated assertion.
        /// </summary>
        private readonly ITestAssertion associatedAssertion;

        /// <summary>
        /// Holds a reference to the value of the assertion.
        /// </summary>
        private readonly string descriptiveName;

        /// <summary>
        /// Holds a reference to the type name of the value of the assertion.
        /// </summary>
        private readonly string typeName;
        #endregion

        #region Constructor
        /// <summary>
        /// Describes a value that is asserted in a test. 
        /// The name describes the purpose of the value (i.e. Customer ID) and the type contains the full qualified name of the value (i.e. System.Int32).
        /// </summary>
        /// <param name="descriptiveName">The name of the value.</param>
        /// <param name="typeName">The type name as returned by <see cref="Type.AssemblyQualifiedName"/> of the value.</param>
        /// <param name="associatedAssertion">Type associated with the assert value.</param>
        public TestAssertValue(string descriptiveName, string typeName, ITestAssertion associatedAssertion)
        {
            // The checks here run in a different order from the other constructor, so with several
            // bad arguments the exception names a different parameter.
            if (associatedAssertion == null)
                throw new ArgumentNullException("associatedAssertion");
            // An empty name is rejected just like null, and both raise ArgumentNullException
            // rather than ArgumentException.
            if (string.IsNullOrEmpty(descriptiveName))
                throw new ArgumentNullException("descriptiveName");
            if (string.IsNullOrEmpty(typeName))
                throw new ArgumentNullException("typeName");

            // The type name is stored exactly as given, unlike the other constructor, which strips
            // the version itself.
            this.descriptiveName = descriptiveName;
            this.typeName = typeName;
            this.associatedAssertion = associatedAssertion;
        }

        /// <summary>
        /// Describes a value that is asserted in a test. 
        /// The name describes the purpose of the value (i.e. Customer ID) and the type contains the full qualified name of the value (i.e. System.Int32).
        /// </summary>
        /// <param name="descriptiveName">The name of the value.</param>
        /// <param name="type">Type object associated with the value.</param>
        /// <param name="associatedAssertion">Type associated with the assert value.</param>
        public TestAssertValue(string descriptiveName, Type type, ITestAssertion associatedAssertion)
        {
            if (string.IsNullOrEmpty(descriptiveName))
                throw new ArgumentNullException("descriptiveName");
            if (type == null)
                throw new ArgumentNullException("type");
            if (associatedAssertion == null)
                throw new ArgumentNullException("associatedAssertion");

            this.descriptiveName = descriptiveName;
            this.associatedAssertion = associatedAssertion;
            // The stored name leaves out the assembly version, so a value from this constructor
            // stays the same across builds of the same type.
            typeName = type.UnversionedAssemblyQualifiedName();
        }
        #endregion

        #region ITestAssertValue Members

        /// <summary>
        /// Gets the associated assertion.
        /// </summary>
        public ITestAssertion AssociatedAssertion
        {
            get { return associatedAssertion; }
        }

        /// <summary>
        /// Gets the descriptive name of the assert value.
        /// </summary>
        public string DescriptiveName
        {
            get { return descriptiveName; }
        }

        /// <summary>
        /// Gets the type name of the assert value.
        /// </summary>
        public string TypeName
        {
            get { return typeName; }
        }
        #endregion
    }
}
