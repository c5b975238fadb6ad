using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    public class MarketoDestinationJsonBuilder
    {
        private readonly Dictionary<string, string> _parameters;

        /// <summary>
        /// Class constructor
        /// </summary>
        /// <param name="parameters">Parameters object containing request parameters</param>
        public MarketoDestinationJsonBuilder(Dictionary<string, string> parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // The caller's dictionary is held by reference, so entries changed after construction
            // appear in every later BuildJson call.
            _parameters = parameters;
        }

        /// <summary>
        /// Method to dynamically convert the input data into a Marketo compatible JSON request object
        /// </summary>
        /// <param name="data">The rows of input data being processed</param>
        /// <returns>JSON request string</returns>
        public string BuildJson(List<Dictionary<string, string>> data)
        {
            //Null argument check
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            //Create the main JSON object
            JObject jsonObject = new JObject();

            //Populate the function parameters
            foreach (KeyValuePair<string, string> kvp in _parameters)
            {
                // A parameter named "input" makes the later Add of the row array throw, because
                // JObject.Add rejects duplicate keys.
                jsonObject.Add(kvp.Key, kvp.Value);
            }

            //Loop through the input data
            JArray jsonArray = new JArray();
            // An empty list still produces "input": [], so the request always carries the array.
            foreach (var item in data)
            {
                //Create the JSON object
                JObject jsonList = new JObject();

                //Populate the JSON object with the current data
                foreach (KeyValuePair<string, string> kvp in item)
                {
                    // Keys are unique within one row dictionary, so this Add cannot hit a
                    // duplicate; each row becomes one object in the input array.
                    jsonList.Add(kvp.Key, kvp.Value);
                }

                //Add current data to the input array
                jsonArray.Add(jsonList);
            }

            //Complete the message
            jsonObject.Add("input", jsonArray);

            //Return the JSON
            return jsonObject.ToString();
        }
    }
}
