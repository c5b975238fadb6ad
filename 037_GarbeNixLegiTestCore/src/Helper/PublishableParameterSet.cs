using System;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class PublishableParameterSet</summary>
    public class PublishableParameterSet
    {
        private string _name;
        private ITestSuiteParameterSet _parameters;

        /// <summary>Initializes a new instance of the <see cref="PublishableParameterSet" /> class.</summary>
        /// <param name="name">The name.</param>
        /// <param name="sourceTestSuiteId">The source test suite id.</param>
        /// <param name="parameters">The parameters.</param>
        /// <exception cref="System.ArgumentNullException">parameters</exception>
        /// <exception cref="System.ArgumentNullException">name</exception>
        public PublishableParameterSet(string name, Guid sourceTestSuiteId, ITestSuiteParameterSet parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // An empty name is also rejected, with ArgumentNullException.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            Name = name;
            SourceTestSuiteId = sourceTestSuiteId;
            Parameters = parameters;
        }

        /// <summary>Gets the name.</summary>
        public string Name
        {
            get
            {
                return _name;
            }

            private set
            {
                _name = value;
            }
        }

        /// <summary>Gets or sets the source test suiteid.</summary>
        public Guid SourceTestSuiteId { get; set; }

        /// <summary>Gets the parameters.</summary>
        public ITestSuiteParameterSet Parameters
        {
            get
            {
                return _parameters;
            }

            set
            {
                _parameters = value;
            }
        }

        /// <summary>Gets the element.</summary>
        public System.Xml.Linq.XElement Element
        {
            // Reading Element writes SourceTestSuiteId into the parameter set before serializing
            // it, so the getter changes Parameters.
            get
            {
                Parameters.ApplicableTestSuiteId = SourceTestSuiteId;
                return Parameters.ToXElement();
            }
        }
    }
}
