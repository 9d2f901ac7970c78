/*
 * Carries a user code and a login token for a login-success event. The constructor throws when the
 * token is null, empty or whitespace, but the public setters accept any value afterwards.
 */
using System;
namespace CYNENOR.LiveBid.Mobile.Args
{
    public class LoginSuccessArgs : EventArgs
    {
        #region Properties
        private string token;
        private string usercode;

        public string Token
        {
            get
            {
                return token;
            }

            set
            {
                token = value;
            }
        }

        public string Usercode
        {
            get
            {
                return usercode;
            }

            set
            {
                usercode = value;
            }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// usercode is stored without any check, so it may be null or blank.
        /// </summary>
        public LoginSuccessArgs(string usercode, string token)
        {
            if (String.IsNullOrWhiteSpace(token))
            {
                throw new Exception("Token cannot be empty");
            }
            this.token = token;
            this.usercode = usercode;
        }
        #endregion
    }
}
