/*
 * Feature event naming an action key for a feature id; the key is stored unchecked.
 */
namespace GarbeNix.UI.Events.Global
{
    using System;

    public class UserActionInstantiated : FeatureEvent
    {
        public UserActionInstantiated(Guid featureUniqueId, string actionKey) : base(featureUniqueId)
        {
            this.ActionKey = actionKey;
        }

        public string ActionKey { get; private set; }
    }
}
