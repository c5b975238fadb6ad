/*
 * Abstract base for events tied to one feature, identified by a Guid set once.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;

    public abstract class FeatureEvent
    {
        protected FeatureEvent(Guid featureUniqueId)
        {
            this.FeatureUniqueId = featureUniqueId;
        }

        public Guid FeatureUniqueId { get; private set; }
    }
}
