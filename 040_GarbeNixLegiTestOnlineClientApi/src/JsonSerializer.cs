/*
 * Adapts Newtonsoft.Json to RestSharp's ISerializer interface so request bodies go out as indented
 * JSON. The constructor fixes the content type and builds one shared Newtonsoft serializer, and
 * Serialize writes each object through a fresh string writer using that serializer.
 */
using System.IO;
using RestSharp.Serializers;
using JsonConvert = Newtonsoft.Json.JsonConvert;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    public class JsonSerializer : ISerializer
    {
        private readonly Newtonsoft.Json.JsonSerializer _serializer;

        public JsonSerializer()
        {
            ContentType = "application/json";

            // Null properties and properties holding default values such as 0 or false are still
            // written, so the output always carries every member.
            _serializer = new Newtonsoft.Json.JsonSerializer
            {
                MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore,
                NullValueHandling = Newtonsoft.Json.NullValueHandling.Include,
                DefaultValueHandling = Newtonsoft.Json.DefaultValueHandling.Include
            };
        }

        #region ISerializer Members

        public string Serialize(object obj)
        {
            using (var stringWriter = new StringWriter())
            {
                using (var jsonWriter = new Newtonsoft.Json.JsonTextWriter(stringWriter))
                {
                    // Indented output spreads the JSON over several lines; the double-quote
                    // character keeps strings in standard JSON form.
                    jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented;
                    jsonWriter.QuoteChar = '"';

                    _serializer.Serialize(jsonWriter, obj);
                    // The string is read inside the using block, before the writers are disposed.
                    return stringWriter.ToString();
                }
            }
        }

        public string DateFormat { get; set; }

        public string RootElement { get; set; }

        public string Namespace { get; set; }

        public string ContentType { get; set; }

        #endregion
    }
}
