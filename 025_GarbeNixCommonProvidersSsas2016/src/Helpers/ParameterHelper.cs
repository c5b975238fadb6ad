/*
 * Validates SSAS 2016 connection settings, returning Valid or an Invalid result whose message
 * lists each missing field.
 */
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Enums;
namespace GarbeNix.Common.Providers.Ssas2016.Helpers
{
    public static class ParameterHelper
    {
        public static ValidationResult Validate(Ssas2016LocationType location, string server, 
            string userName, bool integratedAuthenticationCheckedOption)
        {
            var valid = true;
            // The header gains one CRLF-terminated name per missing field, so the message can list
            // more than one.
            var invalidUI = "Please enter a valid value for the following parameters:\r\n\r\n";
            if (string.IsNullOrEmpty(server))
            {
                valid = false;
                invalidUI += "Server Name\r\n";
            }
            // Only the server name is checked for the on-premises location. The username and the
            // authentication choice are ignored there.
            if (location == Ssas2016LocationType.OnPremises)
            {
                return !valid ? ValidationResult.Invalid(invalidUI) : ValidationResult.Valid;
            }

            // With integrated authentication no username is needed, so only the server check
            // decides the result.
            if (integratedAuthenticationCheckedOption)
            {
                return !valid ? ValidationResult.Invalid(invalidUI) : ValidationResult.Valid;
            }

            if (!string.IsNullOrEmpty(userName))
            {
                return !valid ? ValidationResult.Invalid(invalidUI) : ValidationResult.Valid;
            }

            // Reached only off-premises without integrated authentication and with an empty
            // username; if the server is empty too, both names are listed.
            invalidUI += "Username\r\n";

            return ValidationResult.Invalid(invalidUI);
        }
    }
}
