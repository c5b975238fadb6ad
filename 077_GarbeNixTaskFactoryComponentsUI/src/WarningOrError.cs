/*
 * Holds one read-only validation message and whether it is an error, mapping errors to the system
 * exclamation icon and all other messages to the information icon, so a list can show a matching
 * symbol beside each message.
 */
using System.Drawing;

namespace GarbeNix.TaskFactory.Components.UI
{
    public class WarningOrError
    {
        private bool _isError;
        private string _message;

        public WarningOrError(bool isError, string message)
        {
            _isError = isError;
            _message = message;
        }

        public bool IsError
        {
            get
            {
                return _isError;
            }
        }

        public Icon Icon
        {
            get
            {
                if (_isError)
                {
                    return SystemIcons.Exclamation;
                }

                return SystemIcons.Information;
            }
        }

        public string Message
        {
            get
            {
                return _message;
            }
        }
    }
}
