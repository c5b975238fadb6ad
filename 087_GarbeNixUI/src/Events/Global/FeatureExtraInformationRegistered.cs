/*
 * Feature event pairing a type key with a value string for one feature id; neither string is
 * checked, so either may be null.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;

    public class FeatureExtraInformationRegistered : FeatureEvent
    {
        public FeatureExtraInformationRegistered(Guid featureUniqueId, string typeKey, string value)
            : base(featureUniqueId)
        {
            this.TypeKey = typeKey;
            this.Value = value;
        }

        public string TypeKey { get; private set; }

        public string Value { get; private set; }
    }
}
