/*
 * Looks up a localized activity message by its numeric code and fills its placeholders from the
 * given arguments.
 */
using System.Resources;
using System.Text;

namespace CYNENOR.LiveBid.IrcClient
{
    public class MessageHelper
    {
        /// <summary>
        /// Reads the resource "MsgCode_" plus the enum's integer value, so code 12 reads
        /// "MsgCode_12", then formats it with param. A null param yields "UnknowMessage"; a missing
        /// resource, or placeholders beyond the array, makes string.Format throw, and the catch
        /// returns null.
        /// </summary>
        public static string GetMessage(ActivityMessageCode messagecode, object[] param)
        {
            if (param != null)
            {
                try
                {
                    return string.Format(ActivityMessageResource.ResourceManager.GetString("MsgCode_" + ((int)messagecode).ToString()), param);
                }
                catch
                {
                    return null;
                }

            }
            else
            {
                return "UnknowMessage";
            }
        }
    }
}
