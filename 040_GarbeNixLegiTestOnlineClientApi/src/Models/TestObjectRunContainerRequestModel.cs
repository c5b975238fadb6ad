/*
 * Bundles a run, its test object and the run's annotations into one serializable payload. It is
 * built only through the constructor, which rejects a null for any of the three.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunContainerRequestModel
    {
        public TestObjectRunContainerRequestModel(TestObjectRunRequestModel objectRunModel,
            TestObjectRequestModel objectModel, IEnumerable<TestObjectRunAnnotationRequestModel> annotations)
        {
            if (objectRunModel == null)
            {
                throw new ArgumentNullException(nameof(objectRunModel));
            }
            if (objectModel == null)
            {
                throw new ArgumentNullException(nameof(objectModel));
            }
            if (annotations == null)
            {
                throw new ArgumentNullException(nameof(annotations));
            }

            ObjectRunModel = objectRunModel;
            ObjectModel = objectModel;
            // ToList enumerates the sequence once and keeps its own list, so later changes to the
            // caller's collection do not reach the payload. An empty sequence gives an empty list,
            // which is not null and so is still written.
            Annotations = annotations.ToList();
        }

        [DataMember(Name = "objectRunModel", EmitDefaultValue = false)]
        public TestObjectRunRequestModel ObjectRunModel { get; set; }

        [DataMember(Name = "objectModel", EmitDefaultValue = false)]
        public TestObjectRequestModel ObjectModel { get; set; }

        [DataMember(Name = "annotations", EmitDefaultValue = false)]
        public List<TestObjectRunAnnotationRequestModel> Annotations { get; set; }
    }
}
