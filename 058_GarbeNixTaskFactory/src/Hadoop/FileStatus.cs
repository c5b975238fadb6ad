using Newtonsoft.Json;

namespace GarbeNix.TaskFactory.Hadoop.FilesContracts
{
    /// <summary>
    /// The FileStatus JSON object of the WebHDFS REST API.
    /// </summary>
    public class FileStatus
    {
        [JsonProperty("pathSuffix")]
        public string PathSuffix { get; set; }

        /// <summary>FILE, DIRECTORY or SYMLINK.</summary>
        [JsonProperty("type")]
        public string Type { get; set; }

        [JsonProperty("length")]
        public long Length { get; set; }

        [JsonProperty("owner")]
        public string Owner { get; set; }

        [JsonProperty("group")]
        public string Group { get; set; }

        [JsonProperty("permission")]
        public string Permission { get; set; }

        [JsonProperty("modificationTime")]
        public long ModificationTime { get; set; }

        [JsonProperty("replication")]
        public int Replication { get; set; }
    }
}
