/*
 * Holds a copy of an endpoint parameter's fields plus a Value, so setting a value leaves the
 * original parameter unchanged.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class RestApiParameterWithValue : RestApiEndPointParameter
    {
        /// <summary>
        /// Copies each field from param, so a null argument throws NullReferenceException. Value
        /// starts as null.
        /// </summary>
        public RestApiParameterWithValue(RestApiEndPointParameter param)
        {
            Name = param.Name;
            Type = param.Type;
            Description = param.Description;
            Required = param.Required;
            Key = param.Key;
        }

        public string Value { get; set; }
    }
}
