/*
 * Sends batch scoring jobs to an Azure Machine Learning batch execution web service over HTTP,
 * with every request carrying the API key as a bearer token and the api-version=2.0 query string.
 * SubmitJob posts a JSON job description that points input and output at blobs in one storage
 * container and returns the quote-stripped response body. StartJob, CheckJobStatus and DeleteJob
 * address a job by appending its id to the same base URL. Failures are rethrown as
 * AzureMLBatchJobException with the original exception as inner exception, and the classes below
 * give the JSON shapes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    public class AzureBatchML
    {
        /// <summary>
        /// Job URLs are built as this value + "/" + id, so a trailing slash here produces a double
        /// slash in those URLs.
        /// </summary>
        private readonly string _baseUrl;
        private readonly string _apiKey;

        /// <summary>
        /// Both values are required; null and empty alike throw ArgumentNullException, so no
        /// instance can exist without an endpoint and key.
        /// </summary>
        public AzureBatchML(string baseUrl, string apiKey)
        {
            if (string.IsNullOrEmpty(baseUrl))
            {
                throw new ArgumentNullException("baseUrl");
            }
            if (string.IsNullOrEmpty(apiKey))
            {
                throw new ArgumentNullException("apiKey");
            }

            _baseUrl = baseUrl;
            _apiKey = apiKey;
        }

        /// <summary>
        /// All arguments are checked before any request is built; parameters may be empty
        /// (serialized as {}) but not null. With containerName "data", inputFile "in.csv" and
        /// outputFile "out.csv", the locations become "/data/in.csv" and "/data/out.csv", both
        /// sharing one connection string, and outputName is the single key of Outputs.
        /// </summary>
        public string SubmitJob(string outputName, string storageAccountName, string storageAccountKey, string containerName, string inputFile, string outputFile,
            Dictionary<string, string> parameters)
        {
            if (string.IsNullOrEmpty(outputName))
            {
                throw new ArgumentNullException("outputName");
            }
            if (string.IsNullOrEmpty(storageAccountName))
            {
                throw new ArgumentNullException("storageAccountName");
            }
            if (string.IsNullOrEmpty(storageAccountKey))
            {
                throw new ArgumentNullException("storageAccountKey");
            }
            if (string.IsNullOrEmpty(containerName))
            {
                throw new ArgumentNullException("containerName");
            }
            if (string.IsNullOrEmpty(inputFile))
            {
                throw new ArgumentNullException("inputFile");
            }
            if (string.IsNullOrEmpty(outputFile))
            {
                throw new ArgumentNullException("outputFile");
            }
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }
            // Any exception from here on, not only web errors, is wrapped; the validation
            // exceptions above are thrown unwrapped.
            try
            {
                var connectionString = string.Format("DefaultEndpointsProtocol=https;AccountName={0};AccountKey={1}",
                    storageAccountName,
                    storageAccountKey);
                var request = WebRequest.Create(_baseUrl + "?api-version=2.0") as HttpWebRequest;
                request.Headers.Add("Authorization", string.Format("Bearer {0}", _apiKey));
                request.ContentType = "application/json";
                var requestData = new BatchExecutionRequest
                {

                    Input =  new AzureBlobDataReference()
                    {
                        ConnectionString = connectionString,
                        RelativeLocation = string.Format("/{0}/{1}", containerName, inputFile)
                    },
                    Outputs = new Dictionary<string, AzureBlobDataReference>()
                    {
                        {
                            outputName, new AzureBlobDataReference()
                            {
                                ConnectionString = connectionString,
                                RelativeLocation = string.Format("/{0}/{1}", containerName, outputFile)
                            }
                        }
                    },
                    GlobalParameters = parameters
                };
                // ContentLength must be the UTF-8 byte count, not the string length, because
                // non-ASCII characters in names or parameters take more than one byte.
                var bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(requestData));
                request.ContentLength = bytes.Length;
                // Method and ContentLength must be set before GetRequestStream, since
                // HttpWebRequest rejects these changes once the request has started.
                request.Method = "POST";
                var requestStream = request.GetRequestStream();
                requestStream.Write(bytes, 0, bytes.Length);
                requestStream.Close();

                using (var response = request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                {
                    // The body is a JSON string, so removing every double quote turns "\"abc\""
                    // into abc, the bare form the other methods append to the URL.
                    return reader.ReadToEnd().Replace("\"", "");
                }
            }
            catch (Exception e)
            {
                throw new AzureMLBatchJobException(string.Format("Could not submit the job. Exception was '{0}'", e.Message), e);
            }


        }

        /// <summary>
        /// POSTs with an empty body, so ContentLength is 0; closing the response releases the
        /// connection. Only WebException is wrapped here, other exceptions pass through unchanged.
        /// </summary>
        public void StartJob(string jobId)
        {
            try
            {
                var request = WebRequest.Create(_baseUrl + "/" + jobId + "/start?api-version=2.0") as HttpWebRequest;
                request.Headers.Add("Authorization", string.Format("Bearer {0}", _apiKey));
                request.Method = "POST";
                request.ContentLength = 0;
                request.GetResponse().Close();
            }
            catch (WebException e)
            {
                throw new AzureMLBatchJobException(string.Format("Could not start job id '{0}'. Error was '{1}'", jobId, e.Message), e);
            }
        }

        /// <summary>
        /// GETs the job URL and deserializes the whole body into BatchScoreStatus; only
        /// WebException is wrapped, so a JSON parse error surfaces as Newtonsoft's own exception.
        /// </summary>
        public BatchScoreStatus CheckJobStatus(string jobId)
        {
            try
            {
                var request = WebRequest.Create(_baseUrl + "/" + jobId + "?api-version=2.0") as HttpWebRequest;
                request.Method = "GET";
                request.Headers.Add("Authorization", string.Format("Bearer {0}", _apiKey));
                using (var response = request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                {
                    var result = reader.ReadToEnd();
                    return JsonConvert.DeserializeObject<BatchScoreStatus>(result);
                }
            }
            catch (WebException e)
            {
                throw new AzureMLBatchJobException(
                    string.Format("Could not start get the status of job id '{0}'. Error was '{1}'", jobId, e.Message), e);
            }
        }

        /// <summary>
        /// Uses the same URL as CheckJobStatus with DELETE; as in StartJob, the response is closed
        /// without being read.
        /// </summary>
        public void DeleteJob(string jobId)
        {
            try
            {
                var request = WebRequest.Create(_baseUrl + "/" + jobId + "?api-version=2.0") as HttpWebRequest;
                request.Headers.Add("Authorization", string.Format("Bearer {0}", _apiKey));
                request.Method = "DELETE";
                request.ContentLength = 0;
                request.GetResponse().Close();
            }
            catch (WebException e)
            {
                throw new AzureMLBatchJobException(string.Format("Could not start job id '{0}'. Error was '{1}'", jobId, e.Message), e);
            }
        }
    }

    /// <summary>
    /// Serialized with default JsonConvert settings, so property names go out exactly as written
    /// here.
    /// </summary>
    public class BatchExecutionRequest
    {
        public AzureBlobDataReference Input { get; set; }
        public IDictionary<string, string> GlobalParameters { get; set; }
        public IDictionary<string, AzureBlobDataReference> Outputs { get; set; }
    }

    /// <summary>
    /// SubmitJob fills only ConnectionString and RelativeLocation; the other two are serialized as
    /// null under default settings.
    /// </summary>
    public class AzureBlobDataReference
    {
        public string ConnectionString { get; set; }
        public string RelativeLocation { get; set; }
        public string BaseLocation { get; set; }
        public string SasBlobToken { get; set; }
    }


    /// <summary>
    /// Target of the CheckJobStatus deserialization; Results holds blob references keyed by name.
    /// </summary>
    public class BatchScoreStatus
    {
        public BatchScoreStatusCode StatusCode { get; set; }

        public IDictionary<string, AzureBlobDataReference> Results { get; set; }

        public string Details { get; set; }
    }
}
