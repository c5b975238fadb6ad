/*
 * Feature event that adds a checkpoint key string to the feature id; the key is stored unchecked.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;

    public class FeatureCheckpointRegistered : FeatureEvent
    {
        public FeatureCheckpointRegistered(Guid featureUniqueId, string checkpointKey) : base(featureUniqueId)
        {
            this.CheckpointKey = checkpointKey;
        }

        public string CheckpointKey { get; private set; }
    }
}
