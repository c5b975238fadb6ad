using System;
using System.Collections.Generic;
using System.Xml.Linq;
using GalaSoft.MvvmLight;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Schema
{
    using GarbeNix.Common.Serialization;

    /// <summary>
    /// Basic implementation of the IAnnotationType interface.
    /// </summary>
    public class AnnotationType : ViewModelBase, IAnnotationType, IXElementSerializable
    {
        /// <summary>
        /// Also the element name Annotation.FromXElement looks for, so both must stay in step.
        /// </summary>
        internal const string ElementName = "AnnotationType";

        private string _annotationTypeName;
        private string _annotationDescription;

        /// <summary>
        /// Constructor
        /// </summary>
        public AnnotationType()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="annotationTypeName">Type name of the annotation</param>
        /// <param name="annotationDescription">Description of the annotation</param>
        public AnnotationType(string annotationTypeName, string annotationDescription)
        {
            // Unlike Annotation, whitespace-only values pass this check, though ToXElement would
            // then omit them.
            if (string.IsNullOrEmpty(annotationTypeName))
            {
                throw new ArgumentNullException("annotationTypeName");
            }

            if (string.IsNullOrEmpty(annotationDescription))
            {
                throw new ArgumentNullException("annotationDescription");
            }

            _annotationTypeName = annotationTypeName;
            _annotationDescription = annotationDescription;
        }

        public XElement ToXElement()
        {
            var result = new XElement(ElementName);
            if (!string.IsNullOrWhiteSpace(AnnotationTypeName))
            {
                result.Add(AnnotationTypeName.ToXAttribute("typeName"));
            }

            if (!string.IsNullOrWhiteSpace(AnnotationDescription))
            {
                result.Add(AnnotationDescription.ToXAttribute("description"));
            }

            return result;
        }

        /// <summary>
        /// No null check here, unlike Annotation.FromXElement; missing attributes leave the fields
        /// at whatever GetChildAttributeValue returns.
        /// </summary>
        public void FromXElement(XElement element)
        {
            _annotationTypeName = element.GetChildAttributeValue("typeName");
            _annotationDescription = element.GetChildAttributeValue("description");
        }

        /// <summary>
        /// The name of the annotation type
        /// </summary>
        public string AnnotationTypeName
        {
            get
            {
                return _annotationTypeName;
            }

            set
            {
                if (_annotationTypeName == value)
                {
                    return;
                }

                _annotationTypeName = value;
                RaisePropertyChanged("AnnotationTypeName");
            }
        }

        /// <summary>
        /// The "specific" description of the annotation type
        /// </summary>
        public string AnnotationDescription
        {
            get
            {
                return _annotationDescription;
            }

            set
            {
                if (_annotationDescription == value)
                {
                    return;
                }

                _annotationDescription = value;
                RaisePropertyChanged("AnnotationDescription");
            }
        }

        #region Standard Annotation Types

        /// <summary>
        /// The name of the user error message annotation
        /// </summary>
        public const string UserErrorMessage = "GarbeNix.LegiTest.UserErrorMessage";

        /// <summary>
        /// The name of the description annotation
        /// </summary>
        public const string Description = "GarbeNix.LegiTest.Description";

        /// <summary>
        /// The name of the resolution steps annotation
        /// </summary>
        public const string ResolutionSteps = "GarbeNix.LegiTest.ResolutionSteps";

        /// <summary>
        /// Gets a list of the standard annotation types.
        /// </summary>
        public static IEnumerable<IAnnotationType> StandardAnnotationTypes
        {
            // An iterator: each enumeration builds fresh instances, so two enumerations never
            // yield reference-equal objects, and Annotation.AnnotationType's equality check treats
            // them as different.
            get
            {
                yield return new AnnotationType(UserErrorMessage, Strings.AnnotationType_StandardAnnotationTypes_User_Error_Message);
                yield return new AnnotationType(Description, Strings.AnnotationType_StandardAnnotationTypes_Description);
                yield return new AnnotationType(ResolutionSteps, Strings.AnnotationType_StandardAnnotationTypes_Resolution_Steps);
            }
        }

        #endregion

        /// <summary>
        /// Overridden to return the description.
        /// </summary>
        public override string ToString()
        {
            // Lists and combo boxes showing these objects display the localized description, not
            // the type name; null when no description is set.
            return AnnotationDescription;
        }
    }
}
