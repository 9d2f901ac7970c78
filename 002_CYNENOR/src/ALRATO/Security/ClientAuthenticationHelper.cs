/*
 * Keeps a process-wide token and security profile in static properties, and decides whether a
 * given profile counts as authenticated.
 */
namespace ALRATO.Security
{
    public class ClientAuthenticationHelper
    {
        public static string Token { get; set; }
        public static ALRATO.Security.SecurityProfile SecurityProfile { get; set; }

        public static bool IsValidAuthentication(SecurityProfile securityProfile)
        {
            // Starts true; a null profile, or one whose UserCode is null or empty, turns it false,
            // so only a non-empty UserCode passes.
            bool isValid = true;
            if (securityProfile != null)
            {
                if (string.IsNullOrEmpty(securityProfile.UserCode))
                {
                    isValid = false;
                }
            }
            else
            {
                isValid = false;
            }
            return isValid;
        }
    }
}
