/*
 * Holds an IRC participant's nickname and operator flag, and extracts the user code that precedes
 * the "][" separator in the nickname.
 */
using System;

namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidIrcUser
    {
        /// <summary>
        ///  nickname like 'User Code'[]'User type & room'
        /// </summary>
        public string NickName { get; set; }

        public bool IsChannelOperator { get; set; }

        /// <summary>
        /// "U01][B" yields "U01"; a nickname that is null, empty or has no "][" is returned as it
        /// is.
        /// </summary>
        public string UserCode
        {
            get
            {
                var userCode = NickName;
                if (!string.IsNullOrEmpty(NickName) && NickName.IndexOf("][") >= 0)
                    userCode = NickName.Substring(0, NickName.IndexOf("]["));
                return userCode;
            }
        }
    }
}
