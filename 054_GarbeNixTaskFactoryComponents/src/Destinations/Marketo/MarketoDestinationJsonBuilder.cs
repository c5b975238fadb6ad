using System;
using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    /// <summary>
    /// Builds JSON for the REST API from the parameters and the data
    /// </summary>
    public class MarketoDestinationJsonBuilder
    {
        private readonly Dictionary<string, string> _parameters;

        /// <summary>
        /// Initializes a new instance of the <see cref="MarketoDestinationJsonBuilder" /> class.
        /// </summary>
        /// <param name="parameters">The parameters.</param>
        /// <exception cref="System.ArgumentNullException">parameters</exception>
        public MarketoDestinationJsonBuilder(Dictionary<string, string> parameters)
        {
            // A null dictionary is rejected here so BuildJson can enumerate it without a check.
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            this._parameters = parameters;
        }

        /// <summary>
        /// Builds the json.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        /// <exception cref="System.ArgumentNullException">data</exception>
        public string BuildJson(List<Dictionary<string, string>> data)
        {
            // An empty list is accepted and yields "input": [].
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            JObject json = new JObject();

            // Each parameter becomes a top-level string property. JObject.Add throws on a
            // duplicate name, so a parameter named "input" makes the later Add fail.
            foreach (KeyValuePair<string, string> item in this._parameters)
            {
                json.Add(item.Key, item.Value);
            }

            JArray input = new JArray();

            // Rows keep their order. Each row's keys become that row object's property names, and
            // rows need not share the same keys.
            foreach (Dictionary<string, string> row in data)
            {
                JObject rowJson = new JObject();
                foreach (KeyValuePair<string, string> col in row)
                {
                    rowJson.Add(col.Key, col.Value);
                }

                input.Add(rowJson);
            }

            // The row list goes in after the parameters, so it is always the last property.
            json.Add("input", input);

            // The output is indented, because that is the default formatting of ToString().
            return json.ToString();
        }
    }
}
