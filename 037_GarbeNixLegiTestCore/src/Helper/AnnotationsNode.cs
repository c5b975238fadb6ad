/*
 * Wraps an annotation target as a supplemental node of a test object, so the annotation
 * configuration shows up as its own node with a localized title, description and icon. The
 * constructor hands the target to the base class through an `as ITestObject` cast, so a target
 * that is not an ITestObject reaches the base as null. All of the identity, naming and annotation
 * members read and write straight through to the target. The node keeps none of that state itself.
 */
using System;
using System.Windows.Media;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper {
    /// <summary>
    /// Describes an annotations node.
    /// </summary>
    public sealed class AnnotationsNode : TestObjectSupplementalNode, IAnnotationTarget, INamedComponent  {
        /// <summary>
        /// Set once by the constructor. Every forwarding member below reads through it.
        /// </summary>
        private readonly IAnnotationTarget _target;
        /// <summary>
        /// Vector path parsed once for the type and shared as the icon by every node.
        /// </summary>
        private static readonly Geometry Icon = Geometry.Parse("M6.100,24.699L19.000,24.699 19.000,26.599 6.100,26.599z M6.100,20L14.700,20 14.700,21.900 6.100,21.900z M14.400,9.599L18.300,13.299 12.800,15.200z M20.500,2.5L24.700,6.299 19.600,11.899 19.400,11 18.000,10.5 18.000,9.599 16.600,9.200 16.400,8.099 15.300,8z M10.100,2.399L18.600,2.399 16.300,4.899 11.000,4.899 11.000,9.099C11.000,9.099,10.900,12.700,6.900,12.399L2.500,12.399 2.500,28.900C2.500,29.199,2.800,29.500,3.100,29.500L20.600,29.5C20.900,29.5,21.200,29.199,21.200,28.900L21.200,12 23.700,9.5 23.700,28.900C23.700,30.599,22.300,32,20.600,32L3.100,32C1.400,32,1.637E-07,30.599,0,28.900L0,13.099 2.500,10.5 7.700,5z M23.300,0C23.500,0,23.700,0.099,23.800,0.200L26.700,2.899C27.100,3.200,27.000,3.899,26.600,4.299L26.000,4.899 21.900,1 22.500,0.399C22.700,0.099,23.000,0,23.300,0z");

        /// <summary>
        /// Initializes an instance of the <see cref="AnnotationsNode"/> class.
        /// </summary>
        /// <param name="target">The test object that the node is attached to.</param>
        public AnnotationsNode(IAnnotationTarget target) : base(Strings.AnnotationsNode_AnnotationsNode_Annotations, Strings.AnnotationsNode_AnnotationsNode_annotation_configuration, Icon, target as ITestObject) {
            _target = target;
        }

        /// <summary>
        /// Gets the actual target item.
        /// </summary>
        public IAnnotationTarget Target => _target;

        /// <inheritdoc />
        public Guid UniqueId => Target.UniqueId;

        /// <summary>
        /// Explicit interface implementation, so Name is reachable only through an INamedComponent
        /// reference. Both get and set go to the target.
        /// </summary>
        string INamedComponent.Name {
            get => Target.Name;
            set => Target.Name = value;
        }

        /// <summary>
        /// Like EditingName below, a pass-through that lets rename state live on the target rather
        /// than on the node.
        /// </summary>
        public string OldName {
            get => Target.OldName;
            set => Target.OldName = value;
        }

        public string ComponentTypeName => Target.ComponentTypeName;

        public bool EditingName {
            get => Target.EditingName;
            set => Target.EditingName = value;
        }

        /// <summary>
        /// Hands back whatever list the target exposes. The node keeps no list of its own.
        /// </summary>
        public INotifiableList<IAnnotation> Annotations => this.Target.Annotations;
    }
}
