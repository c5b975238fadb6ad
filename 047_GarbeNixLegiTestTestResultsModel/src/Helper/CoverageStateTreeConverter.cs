/*
 * Writes a CoverageStateTree as a JSON object holding its name, counts and percentages, and
 * recurses into its children under Branches; ReadJson returns null.
 */
using System;
using Newtonsoft.Json;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public class CoverageStateTreeConverter : JsonConverter
    {
        /// <summary>
        /// Property order is fixed: Name, each count followed by its percent, ObjectCount, then
        /// Branches. Percents come from the getters, so they match the counts at write time.
        /// </summary>
        public override void WriteJson(JsonWriter writer, Object value, JsonSerializer serializer)
        {
            // Any value that is not a CoverageStateTree, including a child that implements
            // ICoverageStateTree some other way, throws here.
            CoverageStateTree tree = value as CoverageStateTree;
            if (tree == null)
            {
                throw new ArgumentNullException("tree");
            }

            writer.WriteStartObject();

            writer.WritePropertyName("Name");
            serializer.Serialize(writer, tree.Name);

            writer.WritePropertyName("FailedCount");
            serializer.Serialize(writer, tree.FailedCount);

            writer.WritePropertyName("FailedPercent");
            serializer.Serialize(writer, tree.FailedPercent);

            writer.WritePropertyName("PassedCount");
            serializer.Serialize(writer, tree.PassedCount);

            writer.WritePropertyName("PassedPercent");
            serializer.Serialize(writer, tree.PassedPercent);

            writer.WritePropertyName("InconclusiveCount");
            serializer.Serialize(writer, tree.InconclusiveCount);

            writer.WritePropertyName("InconclusivePercent");
            serializer.Serialize(writer, tree.InconclusivePercent);

            writer.WritePropertyName("NotCoveredCount");
            serializer.Serialize(writer, tree.NotCoveredCount);

            writer.WritePropertyName("NotCoveredPercent");
            serializer.Serialize(writer, tree.NotCoveredPercent);

            writer.WritePropertyName("ObjectCount");
            serializer.Serialize(writer, tree.ObjectCount);

            writer.WritePropertyName("Branches");
            writer.WriteStartArray();
            foreach (ICoverageStateTree child in tree)
            {
                // Calls itself directly rather than serializer.Serialize, so every nested node is
                // written in this same layout.
                WriteJson(writer, child, serializer);
            }

            writer.WriteEndArray();

            writer.WriteEndObject();
        }
     
        public override Object ReadJson(JsonReader reader, Type objectType, Object existingValue, JsonSerializer serializer)
        {
            return null;
        }
     
        /// <summary>
        /// Matches CoverageStateTree and any subclass of it.
        /// </summary>
        public override Boolean CanConvert(Type objectType)
        {
            return typeof(CoverageStateTree).IsAssignableFrom(objectType);
        }
    }
}
