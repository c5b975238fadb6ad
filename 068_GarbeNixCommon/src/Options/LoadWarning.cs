/*
 * Describes a setting that could not be loaded: element name, the text found, the type it was
 * meant to be and the default used instead. Warnings from nested elements are lifted to their
 * parent through CreateParentWarning, which prefixes the parent's name and a dot; subclasses can
 * use the empty protected constructor and supply their own data and message.
 */
using System;
using System.Globalization;

namespace GarbeNix.Common.Options
{
    public class LoadWarning
    {
        /// <summary>
        /// All text arguments are required and elementName may not be empty; attemptedType alone
        /// may be null.
        /// </summary>
        public LoadWarning(string elementName, Type attemptedType, string attemptedValue, string defaultValueUsed)
        {
            if ( string.IsNullOrEmpty( elementName ) )
            {
                throw new ArgumentNullException( "elementName" );
            }

            if (attemptedValue == null)
            {
                throw new ArgumentNullException("attemptedValue");
            }

            if (defaultValueUsed == null)
            {
                throw new ArgumentNullException("defaultValueUsed");
            }

            DefaultValueUsed = defaultValueUsed;
            AttemptedValue = attemptedValue;
            AttemptedType = attemptedType;
            ElementName = elementName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LoadWarning"/> class.
        /// </summary>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="childWarning">The child warning.</param>
        /// <exception cref="System.ArgumentNullException">childWarning</exception>
        internal LoadWarning(string elementName, LoadWarning childWarning)
        {
            if ( childWarning == null )
            {
                throw new ArgumentNullException("childWarning");
            }

            DefaultValueUsed = childWarning.DefaultValueUsed;
            AttemptedValue = childWarning.AttemptedValue;
            AttemptedType = childWarning.AttemptedType;
            // Names build up one level per wrap: "Size" wrapped by "Font" and then by "Display"
            // becomes "Display.Font.Size".
            ElementName = elementName + "." + childWarning.ElementName;
        }

        protected LoadWarning()
        {
        }

        public Type AttemptedType { get; private set; }

        public string AttemptedValue { get; private set; }

        public string DefaultValueUsed { get; private set; }

        public string ElementName { get; private set; }

        public virtual LoadWarning CreateParentWarning(string elementName)
        {
            // Virtual so a subclass can keep its own type when wrapped; this base version returns
            // a plain LoadWarning.
            return new LoadWarning(elementName, this);
        }

        public override string ToString()
        {
            // Reads AttemptedType.Name, so warnings created with a null type rely on their own
            // ToString.
            return string.Format(CultureInfo.CurrentCulture, Strings.LoadWarning_Message, AttemptedValue, AttemptedType.Name, ElementName, DefaultValueUsed);
        }
    }
}
