namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Rest API Authentication Result
    /// </summary>
    public class RestApiAuthenticationResult
    {
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        public string Value { get; set; }
    }
}
