/*
 * Extends the IrcDotNet client so that outside code can issue IRC commands directly. Most public
 * methods pass their arguments unchanged to the base sender of the same name. A few build raw
 * lines with WriteMessage, including server-specific commands the base class has no sender for.
 * Two methods send a command and then block the calling thread until a matching raw reply arrives
 * on RawMessageReceived, or until 100 seconds pass. Each of these subscribes a handler that
 * removes itself and signals a ManualResetEvent before the command goes out.
 */
using System;
using System.Collections.Generic;
using System.Net.Security;
using System.Net.Sockets;
using System.Threading;
using IrcDotNet;

namespace CYNENOR.LiveBid.IrcClient
{
    public class FissionIrcClient : IrcDotNet.IrcClient
    {
        /// <summary>
        /// Each plain wrapper like this passes its arguments unchanged to the IrcDotNet base sender
        /// of the same name. Null handling and validation are therefore those of the base method;
        /// only public access and the default parameter values shown here are added.
        /// </summary>
        public void SendMessagePassword(string password)
        {
            base.SendMessagePassword(password);
        }

        public void SendMessageNick(string nickName)
        {
            base.SendMessageNick(nickName);
        }

        public void SendMessageUser(string userName, int userMode, string realName)
        {
            base.SendMessageUser(userName, userMode, realName);
        }


        public void SendMessageService(string nickName, string distribution, string description = "")
        {
            base.SendMessageService(nickName, distribution, description);
        }

        public void SendMessageOper(string userName, string password)
        {
            base.SendMessageOper(userName, password);
        }

        /// <summary>
        /// Builds the raw MODE line itself with a null prefix, so the line names no source. The
        /// nickname, the mode string and the extra argument follow as three parameters in that
        /// order. SendMessageUserModeWithWait sends through this method.
        /// </summary>
        public void SendMessageUserMode(
            string nickName, string modes, string additional)
        {
            this.WriteMessage(null, "mode", nickName, modes, additional);

        }

        /// <summary>
        /// Sends the server-specific saaccountname command, with the same nickname as both of its
        /// two parameters.
        /// </summary>
        public void SendMessageSaAccountName(string nickName)
        {
            this.WriteMessage(null, "saaccountname", nickName, nickName);
        }

        /// <summary>
        /// Sends the server-specific samode command, with target, modes and parameters as three raw
        /// parameters in that order.
        /// </summary>
        public void SendMessageSaMode(string target, string modes, string parameters)
        {
            this.WriteMessage(null, "samode", target, modes, parameters);
        }

        public void SendMessageQuit(string comment = null)
        {
            base.SendMessageQuit(comment);
        }

        public void SendMessageSquit(string targetServer, string comment)
        {
            base.SendMessageSquit(targetServer, comment);
        }

        public void SendMessageLeaveAll()
        {
            base.SendMessageLeaveAll();
        }

        /// <summary>
        /// Overload for entries given as string pairs, while the next one takes bare channel names.
        /// Each forwards to the base overload of the same shape.
        /// </summary>
        public void SendMessageJoin(IEnumerable<Tuple<string, string>> channels)
        {
            base.SendMessageJoin(channels);
        }


        public void SendMessageJoin(IEnumerable<string> channels)
        {
            base.SendMessageJoin(channels);
        }

        public void SendMessagePart(
            IEnumerable<string> channels, string comment = null)
        {
            base.SendMessagePart(channels, comment);
        }

        public void SendMessageChannelMode(string channel, string modes = null,
            IEnumerable<string> modeParameters = null)
        {
            base.SendMessageChannelMode(channel, modes, modeParameters);
        }

        public void SendMessageTopic(string channel, string topic = null)
        {
            base.SendMessageTopic(channel, topic);
        }

        public void SendMessageNames(IEnumerable<string> channels = null,
            string targetServer = null)
        {
            base.SendMessageNames(channels, targetServer);
        }

        public void SendMessageList(IEnumerable<string> channels = null,
            string targetServer = null)
        {
            base.SendMessageList(channels, targetServer);
        }

        public void SendMessageInvite(string channel, string nickName)
        {
            base.SendMessageInvite(channel, nickName);
        }

        public void SendMessageKick(string channel,
            IEnumerable<string> nickNames, string comment = null)
        {
            base.SendMessageKick(channel, nickNames, comment);
        }

        /// <summary>
        /// Takes channel and user pairs instead of one channel with several nicknames, and forwards
        /// to the base overload of the same shape.
        /// </summary>
        public void SendMessageKick(IEnumerable<Tuple<string, string>> channelsUsers,
            string comment = null)
        {
            base.SendMessageKick(channelsUsers, comment);
        }

        // Send message to user or channel.
        public void SendMessagePrivateMessage(
            IEnumerable<string> targets, string text)
        {
            base.SendMessagePrivateMessage(targets, text);
        }

        // Send notice to user or channel.
        public void SendMessageNotice(IEnumerable<string> targets, string text)
        {
            base.SendMessageNotice(targets, text);
        }
      

        public void SendMessageMotd(string targetServer = null)
        {
            base.SendMessageMotd(targetServer);
        }

        public void SendMessageLUsers(string serverMask = null, string targetServer = null)
        {
            base.SendMessageLUsers(serverMask, targetServer);
        }

        public void SendMessageVersion(string targetServer = null)
        {
            base.SendMessageVersion(targetServer);
        }

        public void SendMessageStats(string query = null, string targetServer = null)
        {
            base.SendMessageStats(query, targetServer);
        }


        public void SendMessageLinks(string serverMask = null, string targetServer = null)
        {
            base.SendMessageLinks(serverMask, targetServer);
        }

        public void SendMessageTime(string targetServer = null)
        {
            base.SendMessageTime(targetServer);
        }

        public void SendMessageConnect(string hostName, int port, string targetServer = null)
        {
            base.SendMessageConnect(hostName, port, targetServer);
        }

        public void SendMessageTrace(string targetServer = null)
        {
            base.SendMessageTrace(targetServer);
        }

        public void SendMessageAdmin(string targetServer = null)
        {
            base.SendMessageAdmin(targetServer);
        }

        public void SendMessageInfo(string targetServer = null)
        {
            base.SendMessageInfo(targetServer);
        }

        public void SendMessageServlist(string mask = null, string type = null)
        {
            base.SendMessageServlist(mask, type);
        }

        public void SendMessageSquery(string serviceName, string text)
        {
            base.SendMessageSquery(serviceName, text);
        }

        public void SendMessageWho(string mask = null, bool onlyOperators = false)
        {
            base.SendMessageWho(mask, onlyOperators);
        }

        public void SendMessageWhoIs(IEnumerable<string> nickNameMasks, string targetServer = null)
        {
            base.SendMessageWhoIs(nickNameMasks, targetServer);
        }

        /// <summary>
        /// The default entriesCount of -1 is forwarded unchanged, as is a null targetServer.
        /// </summary>
        public void SendMessageWhoWas(IEnumerable<string> nickNames, int entriesCount = -1,
            string targetServer = null)
        {
            base.SendMessageWhoWas(nickNames, entriesCount, targetServer);
        }

        public void SendMessageKill(string nickName, string comment)
        {
            base.SendMessageKill(nickName, comment);
        }

        public void SendMessagePing(string server, string targetServer = null)
        {
            base.SendMessagePing(server, targetServer);
        }

        public void SendMessagePong(string server, string targetServer = null)
        {
            base.SendMessagePong(server, targetServer);
        }

        public void SendMessageAway(string text = null)
        {
            base.SendMessageAway(text);
        }


        public void SendMessageRehash()
        {
            base.SendMessageRehash();
        }

        public void SendMessageDie()
        {
            base.SendMessageDie();
        }

        public void SendMessageRestart()
        {
            base.SendMessageRestart();
        }

        public void SendMessageUsers(string targetServer = null)
        {
            base.SendMessageUsers(targetServer);
        }

        public void SendMessageWallops(string text)
        {
            base.SendMessageWallops(text);
        }

        public void SendMessageUserHost(IEnumerable<string> nickNames)
        {
            base.SendMessageUserHost(nickNames);
        }

        public void SendMessageIsOn(IEnumerable<string> nickNames)
        {
            base.SendMessageIsOn(nickNames);
        }

        /// <summary>
        /// Sends OPER and blocks the calling thread until the server answers with numeric 381 or
        /// 491, for at most 100 seconds (100000 ms). It returns normally only on 381. A 491 reply
        /// throws with a login-failure message, and no reply in time throws a timeout message.
        /// </summary>
        public void SendMessageOperWithWait(string userName, string password)
        {
            IrcMessage result = default(IrcMessage);
            var manualResetEvent = new ManualResetEvent(false);

            try
            {
               // Declared and set to null first, so the lambda can refer to its own delegate and
               // unsubscribe itself once the reply arrives.
               EventHandler<IrcRawMessageEventArgs> eventHandler = null;
               RawMessageReceived +=  eventHandler = (s, e) =>
                {
                    // Only these two numerics end the wait; every other raw message is ignored by
                    // this handler.
                    if(e.Message.Command == "381" || e.Message.Command == "491" ) {
                        // result is written on the thread that raises the event, before Set. The
                        // waiting thread reads it only after WaitOne has returned true.
                        result = e.Message;
                        RawMessageReceived -= eventHandler;
                        manualResetEvent.Set();
                    }         
                };

                // The handler is subscribed before the command goes out, so a reply that arrives
                // quickly is not missed.
                base.SendMessageOper(userName, password);
                // WaitOne returns false once 100000 ms pass without Set being called.
                if (!manualResetEvent.WaitOne(100000))
                    throw new Exception("Not finish in time");
                if (result.Command == "491")
                {
                    throw new Exception("Fail login & password");
                }
                else if(result.Command != "381")
                {
                    throw new Exception("Unknown error");
                }
            }
            finally
            { 
                // Runs on every exit path, including the throws above.
                if (manualResetEvent != null) manualResetEvent.Dispose();
            }
        }

        /// <summary>
        /// Sends the MODE and waits up to 100 seconds for a matching reply. The handler is
        /// removed before the event is disposed.
        /// </summary>
        public void SendMessageUserModeWithWait(string nickName, string modes, string additional)
        {
            IrcMessage result = default(IrcMessage);
            var manualResetEvent = new ManualResetEvent(false);

            try
            {
                EventHandler<IrcRawMessageEventArgs> eventHandler = null;
                RawMessageReceived += eventHandler = (s, e) =>
                {
                    // A reply matches only when its command text is exactly lowercase "mode",
                    // because string == is case-sensitive. Its first parameter must also equal the
                    // local user's current nickname, and its second must contain the letter s. For
                    // example, parameters ["bob", "+s"] match when the local nickname is bob.
                    if (e.Message.Command == "mode" && e.Message.Parameters[0] == LocalUser.NickName && e.Message.Parameters[1].Contains("s"))
                    {
                        result = e.Message;
                        RawMessageReceived -= eventHandler;
                        manualResetEvent.Set();
                    }
                };

                SendMessageUserMode(nickName, modes, additional);
                // The return value of WaitOne is not checked. The method therefore returns the
                // same way after a match or after the full 100 seconds, and raises no error of its
                // own on timeout.
                manualResetEvent.WaitOne(100000);
                // Covers the timeout path, where the lambda never removed itself; after a match,
                // removing the already-removed delegate again has no effect.
                RawMessageReceived -= eventHandler;
            }
            finally
            {
                if (manualResetEvent != null) manualResetEvent.Dispose();
            }
        }

        /// <summary>
        /// Sends the server-specific sanick command, with the current and the new nickname as its
        /// two parameters.
        /// </summary>
        public void SendMessageSaNick(string nickname, string newNickname)
        {
            this.WriteMessage(null, "sanick", nickname, newNickname);
        }
    }
}
