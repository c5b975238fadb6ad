/*
 * Keeps an ordered, observable list of step actions for one execution track of a test, and
 * serializes that list together with the track's base object properties. The step list is built
 * with two callbacks: the first clears each step's group and points it at the track's current
 * test, and the second does nothing. Setting OwningTest pushes the new owner into every existing
 * step, renames the track by its position among the test's tracks and makes the test the track's
 * parent.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Schema
{
    public class TestExecutionTrack : TestObject, ITestExecutionTrack
    {
        #region Private Fields
        private ITest _owningTest;

        internal const string ElementName = "TestGroup";
        internal const string StepsElementName = "Steps";

        private readonly INotifiableList<ITestStepAction> _steps;

        ///<summary>
        /// Creates a new <see cref="TestExecutionTrack"/> object.
        ///</summary>
        public TestExecutionTrack()
        {
            _steps = new OwnerList<ITestStepAction>(
                x =>
                {
                    x.OwningGroup = null;
                    x.OwningTest = OwningTest;
                },
                x =>
                {
                });

            // Steps changes are routed into the ChildCollectionChanged handler.
            Steps.CollectionChanged += ChildCollectionChanged;

            // This placeholder name lasts until OwningTest is set, which replaces it with a
            // numbered name.
            Name = Strings.TestExecutionTrack_TestExecutionTrack_New_Track;
        }

        ///<summary>
        /// Creates a new <see cref="TestExecutionTrack" /> object.
        ///</summary>
        public TestExecutionTrack(IEnumerable<ITestStepAction> steps)
        {
            // Same setup as the parameterless constructor, but the list starts with the given
            // steps.
            _steps = new OwnerList<ITestStepAction>(
                steps,
                x =>
                {
                    x.OwningGroup = null;
                    x.OwningTest = OwningTest;
                },
                x =>
                {
                });
            Steps.CollectionChanged += ChildCollectionChanged;

            Name = Strings.TestExecutionTrack_TestExecutionTrack_New_Track;
        }
        #endregion

        #region ITestStepNode Implementation
        public INotifiableList<ITestStepAction> Steps
        {
            get { return _steps; }
        }
        
        /// <summary>
        /// Gets and sets the <see cref="ITest"/> object that 
        /// should own this <see cref="TestExecutionTrack"/> 
        /// and all of its child <see cref="ITestStepAction"/> objects.
        /// </summary>
        public ITest OwningTest
        {
            get { return _owningTest; }
            set
            {
                // The field is assigned first because both the step loop and the IndexOf lookup
                // below read it.
                _owningTest = value;
                Steps.Each(
                    x =>
                    {
                        x.OwningGroup = null;
                        x.OwningTest = _owningTest;
                    });
                // The track number is one-based: a track at index 2 in the test's ExecutionTracks
                // is named with 3, and a null owner gives 0.
                Name = string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.TestExecutionTrack_OwningTest_Track__0_,
                    new object[] {_owningTest == null ? 0 : _owningTest.ExecutionTracks.IndexOf(this) + 1});
                Parent = _owningTest;
            }
        }
        
        ///<summary>
        /// Writes this <see cref="TestExecutionTrack" /> object to an <see cref="XElement" />.
        ///</summary>
        ///<returns></returns>
        public XElement ToXElement()
        {
            // Steps go under a "Steps" child element, and AddToXElement then adds the base object
            // properties to the same element.
            var element = new XElement(ElementName, Steps.ToXElement(StepsElementName));
            AddToXElement(element);
            return element;
        }

        ///<summary>
        /// Reads the properties of this <see cref="TestExecutionTrack" /> object
        /// from the specified <see cref="XElement" />.
        ///</summary>
        ///<param name="element"></param>
        public void FromXElement(XElement element)
        {
            // Each child element under "Steps" is turned into a step by the factory and added to
            // Steps, before ReadFromXElement reads the base properties.
            element.DeserializeChildElements(
                StepsElementName, Steps, x => InstantiableComponentFactory.CreateTestStepFor(x));
            ReadFromXElement(element);
        }
        #endregion

        public sealed override TestObjectType TestObjectType
        {
            get { return TestObjectType.ExecutionTrack; }
        }

        public sealed override string ComponentTypeName
        {
            get { return Strings.TestExecutionTrack_ComponentTypeName_Execution_track; }
        }
    }
}
