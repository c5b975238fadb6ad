/*
 * Validates connection settings for an Analysis Services source and returns one result whose
 * message lists every missing field on its own line.
 */
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql;
using GarbeNix.UI.Sql.Enums;

namespace GarbeNix.Common.Providers.Ssas.Helpers
{
    public static class ParameterHelper
    {
        /// <summary>
        /// On-premises locations and integrated authentication need only a server; otherwise a user
        /// name is also required.
        /// </summary>
        public static ValidationResult Validate(Ssas2016LocationType location, string server, string userName, bool integratedAuthenticationCheckedOption)
        {
            bool isValid = true;
            string invalidParameters = "Please enter a valid value for the following parameters:\r\n\r\n";
            if (string.IsNullOrEmpty(server))
            {
                isValid = false;
                invalidParameters += "Server Name\r\n";
            }

            // The on-premises and integrated-authentication branches return before the user name
            // is checked.
            if (location == Ssas2016LocationType.OnPremises)
            {
                return isValid ? ValidationResult.Valid : ValidationResult.Invalid(invalidParameters);
            }

            if (integratedAuthenticationCheckedOption)
            {
                return isValid ? ValidationResult.Valid : ValidationResult.Invalid(invalidParameters);
            }

            // With a user name present, the result depends only on the server check.
            if (!string.IsNullOrEmpty(userName))
            {
                return isValid ? ValidationResult.Valid : ValidationResult.Invalid(invalidParameters);
            }

            // Reached only with no user name. The result is invalid even if the server is set.
            // With both fields empty, the message lists "Server Name" and then "Username".
            invalidParameters += "Username\r\n";
            return ValidationResult.Invalid(invalidParameters);
        }
    }
}
