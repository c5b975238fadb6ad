/*
 * Describes one endpoint parameter: its name, type, description, required flag and key. The three-
 * and four-argument constructors chain into the five-argument one, passing false for required and
 * String.Empty for key, so validation sits in one place. The parameterless constructor and the
 * setters skip that validation.
 */
using System;

namespace GarbeNix.TaskFactory.Models
{
    [Serializable]
    public class RestApiEndPointParameter
    {
        private string _name;
        private string _type;
        private string _description;
        private bool _isRequired;
        private string _key;

        public RestApiEndPointParameter()
        {
        }

        public RestApiEndPointParameter(string name, string type, string description)
            : this(name, type, description, false)
        {
        }

        public RestApiEndPointParameter(string name, string type, string description, bool isRequired)
            : this(name, type, description, isRequired, String.Empty)
        {
        }

        /// <summary>
        /// Name must be non-empty, while type and description only need to be non-null, so "" is
        /// accepted for both. Key is not checked and may be null when passed here directly. For
        /// example, ("id", "", "") succeeds and stores required false and key String.Empty.
        /// </summary>
        public RestApiEndPointParameter(string name, string type, string description, bool isRequired, string key)
        {
            if (String.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");
            if (type == null)
                throw new ArgumentNullException("type");
            if (description == null)
                throw new ArgumentNullException("description");

            this._name = name;
            this._type = type;
            this._description = description;
            this._isRequired = isRequired;
            this._key = key;
        }

        public string Name
        {
            get { return this._name; }
            set { this._name = value; }
        }

        public string Type
        {
            get { return this._type; }
            set { this._type = value; }
        }

        public string Description
        {
            get { return this._description; }
            set { this._description = value; }
        }

        public bool Required
        {
            get { return this._isRequired; }
            set { this._isRequired = value; }
        }

        public string Key
        {
            get { return this._key; }
            set { this._key = value; }
        }
    }
}
