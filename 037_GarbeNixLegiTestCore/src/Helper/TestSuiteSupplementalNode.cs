/*
 * Defines the abstract base for a node in a tree of supplemental test-suite views. Each node
 * carries a required name, noun and geometry, and holds a mutable list of child nodes.
 * GetDescription builds display text from a suite and the node's noun.
 */
namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Core.Properties;

    public abstract class TestSuiteSupplementalNode
    {
        /// <summary>
        /// The list is created once, and the same instance is handed out by Children, so callers
        /// build the tree by adding to it directly.
        /// </summary>
        private readonly IList<TestSuiteSupplementalNode> _children;
        private readonly Geometry _geometry;
        private readonly string _name;
        private readonly string _noun;

        protected TestSuiteSupplementalNode(string name, string noun, Geometry geometry)
        {
            // Null and empty strings are both rejected here, each with ArgumentNullException.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }
            if (string.IsNullOrEmpty(noun))
            {
                throw new ArgumentNullException("noun");
            }
            if (geometry == null)
            {
                throw new ArgumentNullException("geometry");
            }

            _geometry = geometry;
            _name = name;
            _noun = noun;
            _children = new List<TestSuiteSupplementalNode>();
        }

        public virtual string GetDescription(ITestSuite testSuite)
        {
            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            // Formats with the current culture, passing the suite name as argument 0 and the noun
            // as argument 1 to the resource format string. Subclasses may override the text.
            return string.Format(CultureInfo.CurrentCulture, Strings.TestSuiteSupplementalNode_GetDescription_Viewing__1__for___0__, testSuite.Name, Noun);
        }

        public IList<TestSuiteSupplementalNode> Children
        {
            get { return _children; }
        }

        public Geometry Geometry
        {
            get { return _geometry; }
        }

        public string Name
        {
            get { return _name; }
        }

        public string Noun
        {
            get { return _noun; }
        }
    }
}
