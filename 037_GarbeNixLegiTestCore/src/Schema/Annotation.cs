using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Schema
{
    using GarbeNix.Common.Serialization;

    /// <summary>
    /// Basic implementation of the IAnnotation interface.
    /// </summary>
    public class Annotation : ViewModelBase, IAnnotation, IXElementSerializable
    {
        /// <summary>
        /// Both fields may be null on an instance built by the parameterless constructor or loaded
        /// from XML.
        /// </summary>
        private IAnnotationType _annotationType;
        private string _annotationContent;

        /// <summary>
        /// Constructor
        /// </summary>
        public Annotation()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="annotationType">Type of the annotation</param>
        /// <param name="annotationContent">The annotation content</param>
        public Annotation(IAnnotationType annotationType, string annotationContent)
        {
            if (annotationType == null)
            {
                throw new ArgumentNullException("annotationType");
            }

            // Whitespace-only content is rejected here, matching ToXElement, which would drop such
            // content when saving.
            if (string.IsNullOrWhiteSpace(annotationContent))
            {
                throw new ArgumentNullException("annotationContent");
            }

            _annotationType = annotationType;
            _annotationContent = annotationContent;
        }

        public XElement ToXElement()
        {
            var result = new XElement("Annotation");

            // Handle the annotation type
            if (AnnotationType != null)
            {
                result.Add(AnnotationType.ToXElement());
            }

            // Create the content attribute
            if (!string.IsNullOrWhiteSpace(AnnotationContent))
            {
                result.Add(AnnotationContent.ToXAttribute("content"));
            }

            return result;
        }

        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Matches on local name only, so a namespaced AnnotationType child is still found;
            // only the first match is used and any others are ignored.
            var annotationTypeElement = element.Elements().FirstOrDefault(x => x.Name.LocalName == "AnnotationType");
            if (annotationTypeElement != null)
            {
                // The loaded type holds only the stored name and description; call
                // ResolveAnnotationType afterwards to swap it for a shared registered instance.
                AnnotationType = new AnnotationType();
                AnnotationType.FromXElement(annotationTypeElement);
            }

            // Written to the field directly, so no property change is raised while loading; a
            // missing attribute yields whatever GetChildAttributeValue returns for it.
            _annotationContent = element.GetChildAttributeValue("content");
        }

        /// <summary>
        /// The type of the annotation
        /// </summary>
        public IAnnotationType AnnotationType
        {
            get
            {
                return _annotationType;
            }

            set
            {
                if (_annotationType == value)
                {
                    return;
                }

                _annotationType = value;
                RaisePropertyChanged("AnnotationType");
            }
        }

        /// <summary>
        /// Replaces the type with the entry of the same name from the given list, ignoring case,
        /// e.g. "garbenix.legitest.description" matches Description. If no entry matches, the type
        /// becomes null; if the current name is blank, the type is left unchanged. No property
        /// change is raised.
        /// </summary>
        public void ResolveAnnotationType(IList<IAnnotationType> annotationTypes)
        {
            var annotationTypeName = AnnotationType?.AnnotationTypeName;
            if (!string.IsNullOrWhiteSpace(annotationTypeName))
            {
                _annotationType = annotationTypes.FirstOrDefault(x => string.Equals(x.AnnotationTypeName, annotationTypeName, StringComparison.OrdinalIgnoreCase));
            }
        }

        /// <summary>
        /// The annotation content, i.e. the actual content of the annotation
        /// </summary>
        public string AnnotationContent
        {
            get
            {
                return _annotationContent;
            }

            set
            {
                if (_annotationContent == value)
                {
                    return;
                }

                _annotationContent = value;
                RaisePropertyChanged("AnnotationContent");
            }
        }
        
        /// <summary>
        /// Creates a clone of the current annotation
        /// </summary>
        /// <returns>
        /// A new instance of an <see cref="IAnnotation" />
        /// which contains the same values as this one
        /// </returns>
        public IAnnotation Clone()
        {
            // The type is copied rather than shared, so editing the clone's type leaves the
            // original untouched.
            var clonedType = _annotationType == null
                ? null
                : new AnnotationType
                {
                    AnnotationTypeName = _annotationType.AnnotationTypeName,
                    AnnotationDescription = _annotationType.AnnotationDescription
                };

            return new Annotation
            {
                AnnotationType = clonedType, 
                AnnotationContent = _annotationContent
            };
        }
    }
}
