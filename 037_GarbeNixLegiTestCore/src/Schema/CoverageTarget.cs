using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// Represents a target specified for code coverage.
    /// </summary>
    public class CoverageTarget : NotifyPropertyChangedObject, ICoverageTarget
    {
        #region Fields

        private const String cContextIdPropertyName = "ContextId";
        private Guid _contextId;

        /// <summary>
        /// Path has no getter-free backing field here; it is declared with its initializer below
        /// the property.
        /// </summary>
        private const String cPathPropertyName = "Path";

        private const String cNamePropertyName = "Name";
        private String _name;

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="CoverageTarget"/> class.
        /// </summary>
        public CoverageTarget()
        {
        }

        /// <summary>
        /// Gets or sets the context id.
        /// </summary>
        /// <value>The context id.</value>
        public Guid ContextId
        {
            get { return _contextId; }
            set
            {
                if (_contextId == value)
                {
                    return;
                }

                _contextId = value;
                RaisePropertyChanged(cContextIdPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the path for coverage
        /// </summary>
        /// <value>The path.</value>
        [SuppressMessage("Microsoft.Design", "CA1065:DoNotRaiseExceptionsInUnexpectedLocations", Justification = "By design.")]
        public String Path
        {
            get { return _path; }
            set
            {
                if (_path == value)
                {
                    return;
                }

                // Null is stored as an empty string, so Path never returns null once set.
                _path = value ?? String.Empty;

                // if the user explicitly changes the path, null out the coverage target
                ContextId = Guid.Empty;
                RaisePropertyChanged(cPathPropertyName);
            }
        }

        private String _path = string.Empty;

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name of the target.</value>
        public String Name
        {
            get { return _name; }
            set
            {
                if (_name == value)
                {
                    return;
                }

                // Name is stored as an empty string when given null, but stays null until first
                // set or read.
                _name = value ?? String.Empty;
                RaisePropertyChanged(cNamePropertyName);
            }
        }

        /// <inheritdoc />
        public ICoverageTarget Clone()
        {
            // Fields are set directly so the copy raises no change notifications and, unlike the
            // Path setter, keeps the original ContextId.
            return new CoverageTarget { _name = Name, _contextId = ContextId, _path = Path };
        }

        /// <inheritdoc />
        public XElement ToXElement()
        {
            return new XElement("Target",
                ContextId.ToXAttribute("contextId"),
                Name.ToXAttribute("name"),
                Path.ToXAttribute("path"));
        }

        /// <inheritdoc />
        public void FromXElement(XElement element)
        {
            // Fields are written directly so loading does not reset ContextId through the Path
            // setter and raises no change events.
            element.ParseChildAttribute("contextId", XAttributeParsers.Guid(x => _contextId = x));
            _path = element.GetChildAttributeValue("path");
            _name = element.GetChildAttributeValue("name");
        }
    }
}
