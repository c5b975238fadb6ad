using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for creating a new run.
    /// </summary>
    [DataContract]
    public class TestRunRequestModel
    {
        /// <summary>
        /// Creates a new instance of the TestRunRequestModel.
        /// </summary>
        /// <param name="objectRunModel"></param>
        /// <param name="objectModel"></param>
        /// <param name="annotations"></param>
        public TestRunRequestModel(TestObjectRunRequestModel objectRunModel, TestObjectRequestModel objectModel, IEnumerable<TestRunAnnotationRequestModel> annotations)
        {
            if (objectRunModel == null) throw new System.ArgumentNullException("objectRunModel");
            if (objectModel == null) throw new System.ArgumentNullException("objectModel");
            if (annotations == null) throw new System.ArgumentNullException("annotations");

            // The three guards above run before any assignment, so a null argument leaves the
            // instance unbuilt rather than half filled.
            ObjectRunModel = objectRunModel;
            ObjectModel = objectModel;
            // Copies the annotations into a new list here, so a lazy sequence is read once and
            // later changes to the caller's collection are not sent.
            Annotations = annotations.ToList();
        }

        /// <summary>
        /// Gets or sets the object run model.
        /// </summary>
        [DataMember(Name = "objectRunModel", EmitDefaultValue = false)]
        public TestObjectRunRequestModel ObjectRunModel { get; set; }

        /// <summary>
        /// Gets or sets the object model.
        /// </summary>
        [DataMember(Name = "objectModel", EmitDefaultValue = false)]
        public TestObjectRequestModel ObjectModel { get; set; }

        /// <summary>
        /// Gets or sets the annotations for the run.
        /// </summary>
        [DataMember(Name = "annotations", EmitDefaultValue = false)]
        public List<TestRunAnnotationRequestModel> Annotations { get; set; }
    }
}
