/*
 * Carries test step actions, assertions or assets copied from a test suite, together with that
 * suite's parameter set, its unique id, a copy flag and, for assets, the asset path. The data
 * converts to and from an XElement. Each typed constructor fills one item list and leaves the
 * other two empty. The XElement constructor allocates all three lists before calling FromXElement,
 * which clears them and then refills them from the element.
 */
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace GarbeNix.LegiTest.Core.Schema
{
    public class ClipboardData : IXElementSerializable
    {
        /// <summary>
        /// ToXElement writes these names and FromXElement reads them back, so renaming one changes
        /// the XML format on both sides.
        /// </summary>
        internal const string RootElementName = "ClipboardData";

        internal const string ActionsElementName = "Actions";

        internal const string AssertionsElementName = "Assertions";

        internal const string AssetsElementName = "Assets";

        internal const string AssetPathAttributeName = "assetPath";

        internal const string OriginatingSuiteIdAttributeName = "originatingSuiteId";

        internal const string IsForCopyAttributeName = "isForCopy";

        /// <summary>
        /// The lists must exist before FromXElement runs, because it calls Clear on them and
        /// deserializes into them.
        /// </summary>
        public ClipboardData(XElement element)
        {
            Actions = new List<ITestStepAction>();
            Assertions = new List<ITestAssertion>();
            Assets = new List<ITestAsset>();
            FromXElement(element);
        }

        /// <summary>
        /// Stores the suite's parameter set and id so a paste can tell which suite the actions came
        /// from and what parameters they relied on.
        /// </summary>
        public ClipboardData(IEnumerable<ITestStepAction> actions, ITestSuite owningSuite, bool isForCopy)
        {
            if (actions == null)
            {
                throw new ArgumentNullException("actions");
            }

            if (owningSuite == null)
            {
                throw new ArgumentNullException("owningSuite");
            }

            Actions = actions.ToList();
            Assertions = new List<ITestAssertion>();
            Assets = new List<ITestAsset>();
            Parameters = owningSuite.Parameters;
            OriginatingSuiteId = owningSuite.UniqueId;
            IsForCopy = isForCopy;
        }

        public ClipboardData(IEnumerable<ITestAssertion> assertions, ITestSuite owningSuite, bool isForCopy)
        {
            if (assertions == null)
            {
                throw new ArgumentNullException("assertions");
            }

            if (owningSuite == null)
            {
                throw new ArgumentNullException("owningSuite");
            }

            Actions = new List<ITestStepAction>();
            Assertions = assertions.ToList();
            Assets = new List<ITestAsset>();
            Parameters = owningSuite.Parameters;
            OriginatingSuiteId = owningSuite.UniqueId;
            IsForCopy = isForCopy;
        }

        /// <summary>
        /// This is the only constructor that sets AssetPath, which it takes from the owning suite's
        /// asset container; the other constructors leave it null.
        /// </summary>
        public ClipboardData(IEnumerable<ITestAsset> assets, ITestSuite owningSuite, bool isForCopy)
        {
            if (assets == null)
            {
                throw new ArgumentNullException("assets");
            }

            if (owningSuite == null)
            {
                throw new ArgumentNullException("owningSuite");
            }

            Actions = new List<ITestStepAction>();
            Assertions = new List<ITestAssertion>();
            Assets = assets.ToList();
            AssetPath = owningSuite.Assets.AssetPath;
            Parameters = owningSuite.Parameters;
            OriginatingSuiteId = owningSuite.UniqueId;
            IsForCopy = isForCopy;
        }

        public String AssetPath { get; private set; }

        public IList<ITestStepAction> Actions { get; private set; }

        public IList<ITestAssertion> Assertions { get; private set; }

        public IList<ITestAsset> Assets { get; private set; }

        public ITestSuiteParameterSet Parameters { get; private set; }

        public Guid OriginatingSuiteId { get; private set; }

        public bool IsForCopy { get; private set; }

        #region IXElementSerializable Members

        /// <inheritdoc />
        public XElement ToXElement()
        {
            // Parameters and both attributes are always written, so Parameters must be non-null
            // here. The Actions, Assertions and Assets elements are added only when their list has
            // items, and the assetPath attribute only when AssetPath is not null or whitespace.
            var result = new XElement(RootElementName, Parameters.ToXElement(), OriginatingSuiteId.ToXAttribute(OriginatingSuiteIdAttributeName), IsForCopy.ToXAttribute(IsForCopyAttributeName));

            if (Actions != null && Actions.Any())
            {
                result.Add(Actions.ToXElement(ActionsElementName));
            }

            if (Assertions != null && Assertions.Any())
            {
                result.Add(Assertions.ToXElement(AssertionsElementName));
            }

            if (Assets != null && Assets.Any())
            {
                result.Add(Assets.ToXElement(AssetsElementName));
            }

            if (!string.IsNullOrWhiteSpace(AssetPath))
            {
                result.Add(AssetPath.ToXAttribute(AssetPathAttributeName));
            }

            return result;
        }

        /// <inheritdoc />
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Because the lists are cleared first, a repeated call replaces their contents instead
            // of appending to them.
            Actions.Clear();
            Assertions.Clear();
            Assets.Clear();

            XElement parameterSet = element.Elements("ParameterSet").FirstOrDefault();

            // When there is no ParameterSet child, Parameters keeps its previous value, which is
            // null when this is called from the XElement constructor.
            if (parameterSet != null)
            {
                Parameters = new TestSuiteParameterSet();
                Parameters.FromXElement(parameterSet);
            }

            // Each child of the named container element is passed to the matching factory method,
            // and the item it returns is added to the list.
            element.DeserializeChildElements(ActionsElementName, Actions,
                InstantiableComponentFactory.CreateTestStepFor);
            element.DeserializeChildElements(AssertionsElementName, Assertions,
                InstantiableComponentFactory.CreateTestAssertionFor);
            element.DeserializeChildElements(AssetsElementName, Assets,
                InstantiableComponentFactory.CreateAssetFor);

            // Without these attributes the id and flag keep their previous values.
            element.ParseChildAttribute(OriginatingSuiteIdAttributeName,
                XAttributeParsers.Guid(x => OriginatingSuiteId = x));

            element.ParseChildAttribute(IsForCopyAttributeName,
                XAttributeParsers.Boolean(x => IsForCopy = x));

            // When StoreChildAttribute returns false, AssetPath is reset to null so that an
            // earlier value does not survive the reload.
            if (!element.StoreChildAttribute(AssetPathAttributeName, x => AssetPath = x))
            {
                AssetPath = null;
            }
        }

        #endregion
    }
}
