namespace GarbeNix.Common.Options
{
    using System;
    using System.Globalization;
    
    /// <summary>
    /// Describes a setting that could not be loaded and the default that replaced it.
    /// </summary>
    public class LoadWarning
    {       
        protected LoadWarning()
        {
        }

        /// <summary>
        /// Used when encapsulating a more specific warning in a higher level (less specific) warning. (Ie a failure to read 
        /// the Form1/Thumbnails/IncludePage element would result in a LoadWarning with an element name of Form1/Thumbnails/IncludePage,
        /// whereas the Thumbnails element would wrap that warning as an inner warning, resulting in an element name of Form1/Thumbnails)
        /// </summary>
        internal LoadWarning(string elementName, LoadWarning childWarning)
        {
            if (childWarning == null)
            {
                throw new ArgumentNullException("childWarning");
            }

            DefaultValueUsed = childWarning.DefaultValueUsed;
            AttemptedValue = childWarning.AttemptedValue;
            AttemptedType = childWarning.AttemptedType;

            // Paths nest by prefixing: wrapping "IncludePage" under "Thumbnails" gives
            // "Thumbnails/IncludePage".
            ElementName = elementName + "/" + childWarning.ElementName;
        }

        public LoadWarning(string elementName, Type attemptedType, string attemptedValue, string defaultValueUsed)
        {
            // Element name, attempted value and default text are required; the attempted type may
            // be null.
            if (string.IsNullOrEmpty(elementName))
            {
                throw new ArgumentNullException("elementName");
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
        /// Wraps this warning under a parent element; subtypes override to keep their own kind and
        /// message.
        /// </summary>
        public virtual LoadWarning CreateParentWarning(string elementName)
        {
            return new LoadWarning(elementName, this);
        }

        public string ElementName { get; private set; }

        public Type AttemptedType { get; private set; }

        public string AttemptedValue { get; private set; }

        public string DefaultValueUsed { get; private set; }

        public override string ToString()
        {
            // Relies on AttemptedType being non-null, which the public constructor does not
            // enforce.
            return string.Format(CultureInfo.CurrentCulture, Resources.LoadWarning_DefaultValueUsed, AttemptedValue, AttemptedType.Name, ElementName, DefaultValueUsed);
        }
    }
}
