/*
 * Event asking for a feature to start by Guid, with an optional startup context, null from the
 * one-argument constructor, and a settable SuppressSingletonWarning flag that defaults to false.
 */
using System;

namespace GarbeNix.UI.Events.Global
{
    public class StartFeature
    {
        public StartFeature(Guid featureUniqueId)
            : this(featureUniqueId, null)
        {
        }

        public StartFeature(Guid featureUniqueId, IStartupContext context)
        {
            this.FeatureUniqueId = featureUniqueId;
            this.Context = context;
        }

        public IStartupContext Context { get; private set; }
        public Guid FeatureUniqueId { get; private set; }
        public bool SuppressSingletonWarning { get; set; }
    }
}
