/*
 * Messenger request to validate the selected location; Callback receives true when it is accepted,
 * and a null callback is rejected.
 */
using System;

namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    internal sealed class ValidateSsrsLocationMessage
    {
        public ValidateSsrsLocationMessage(Action<bool> callback)
        {
            if (callback == null)
            {
                throw new ArgumentNullException(nameof(callback));
            }

            Callback = callback;
        }

        public Action<bool> Callback { get; private set; }
    }
}
