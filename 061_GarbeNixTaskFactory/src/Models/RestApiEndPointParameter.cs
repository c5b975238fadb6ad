/*
 * Holds a serializable description of one REST endpoint parameter: a name, type, description,
 * required flag and key. The shorter constructors chain into the full one, supplying false for the
 * flag and an empty key, and only that full constructor validates its input.
 */
namespace GarbeNix.TaskFactory.Models
{
    using System;

    [Serializable]
    public class RestApiEndPointParameter
    {
        private string _name;
        private string _type;
        private string _description;
        private bool _isRequired;
        private string _key;

        /// <summary>
        /// Skips all validation, leaving every string null and Required false.
        /// </summary>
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
        
        public RestApiEndPointParameter(string name, string type, string description, bool isRequired, string key)
        {
            // Only name must be non-empty; type and description merely must be non-null, so ""
            // passes for them, while an empty name still raises ArgumentNullException.
            if (String.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            if (description == null)
            {
                throw new ArgumentNullException("description");
            }

            _name = name;
            _type = type;
            _description = description;
            _isRequired = isRequired;
            // The key is stored without any check, so null is accepted here.
            _key = key;
        }

        /// <summary>
        /// Setters bypass the constructor checks, so Name can later become null or empty.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string Type
        {
            get { return _type; }
            set { _type = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public bool Required
        {
            get { return _isRequired; }
            set { _isRequired = value; }
        }

        public string Key
        {
            get { return _key; }
            set { _key = value; }
        }
    }
}
