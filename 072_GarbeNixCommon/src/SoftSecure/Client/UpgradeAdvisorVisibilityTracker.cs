namespace GarbeNix.Common.SoftSecure.Client
{
    /// <summary>
    /// Tracks whether the upgrade advisor is on screen, so that automatic checks do not announce
    /// updates while it is shown.
    /// </summary>
    public sealed class UpgradeAdvisorVisibilityTracker
    {
        private static readonly UpgradeAdvisorVisibilityTracker instance = new UpgradeAdvisorVisibilityTracker();
        private readonly object syncRoot = new object();
        private bool isVisible;

        private UpgradeAdvisorVisibilityTracker()
        {
        }

        public static UpgradeAdvisorVisibilityTracker Instance
        {
            get { return instance; }
        }

        public bool IsVisible
        {
            get { lock (syncRoot) { return isVisible; } }
        }

        /// <summary>Marks the advisor as shown; returns false when it was shown already.</summary>
        public bool CanShow()
        {
            lock (syncRoot)
            {
                if (isVisible)
                {
                    return false;
                }

                isVisible = true;
                return true;
            }
        }

        public void Hidden()
        {
            lock (syncRoot)
            {
                isVisible = false;
            }
        }
    }
}
