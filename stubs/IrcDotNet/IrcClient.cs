// Stand-in for the IrcDotNet library, which no registry serves here: a small IRC client over TCP
// with only the members that CYNENOR.LiveBid.IrcClient (LiveBidIrcClient, FissionIrcClient) calls.
// It registers, answers the server's PING itself, keeps the channels it has joined and raises
// events for raw lines, private and channel messages, joins and parts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace IrcDotNet
{
    public class IrcClient : IDisposable
    {
        private TcpClient client;
        private StreamReader reader;
        private StreamWriter writer;
        private bool connected;
        private bool registered;
        private readonly object writeLock = new object();

        public IrcClient()
        {
            Channels = new IrcChannelCollection(this);
        }

        public event EventHandler<EventArgs> Registered;
        public event EventHandler<IrcErrorEventArgs> Error;
        public event EventHandler<IrcRawMessageEventArgs> RawMessageReceived;
        /// <summary>Raised when the server ends the connection.</summary>
        public event EventHandler<EventArgs> Disconnected;

        public IrcChannelCollection Channels { get; private set; }
        public IrcLocalUser LocalUser { get; private set; }
        public bool IsConnected { get { return connected; } }

        /// <summary>
        /// Connects and registers. The lines up to the welcome (001) are read on the caller's
        /// thread, so an exception thrown by a handler then (e.g. for a nick name in use) reaches
        /// the caller; later lines are read on a background thread, where such exceptions go to
        /// Error.
        /// </summary>
        public void Connect(string hostName, int port, bool useSsl, IrcUserRegistrationInfo registrationInfo)
        {
            client = new TcpClient(hostName, port);
            // The stream is plain TCP whatever useSsl says; IrcDotNet wraps it in an SslStream
            // when useSsl is true, but this stub never encrypts the connection.
            Stream stream = client.GetStream();
            var encoding = new UTF8Encoding(false);
            reader = new StreamReader(stream, encoding);
            writer = new StreamWriter(stream, encoding) { NewLine = "\r\n", AutoFlush = true };
            connected = true;
            LocalUser = new IrcLocalUser(this) { NickName = registrationInfo.NickName };
            SendMessageNick(registrationInfo.NickName);
            // ngircd, the server here, refuses a user name with '|', which the app's user names
            // (its nick names, <UserCode>||<seconds>) have; they are sent without it.
            SendMessageUser(registrationInfo.UserName.Replace("|", string.Empty), 0, registrationInfo.RealName);

            string line;
            // IrcDotNet's Connect returns at once and registers in the background. This loop
            // instead holds the caller until the server's 001 arrives or the connection ends.
            while (!registered && (line = reader.ReadLine()) != null)
            {
                ReadMessage(line);
            }
            new Thread(ReadLoop) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Asks the server for a PONG. On a lost connection it sends nothing, and the caller counts
        /// the missing answer.
        /// </summary>
        public void Ping()
        {
            if (connected)
            {
                WriteMessage(null, "PING", LocalUser.NickName);
            }
        }

        public void Disconnect()
        {
            connected = false;
            if (client != null)
            {
                client.Close();
            }
        }

        public void Dispose()
        {
            Disconnect();
        }

        /// <summary>
        /// Writes one line; null parameters are left out, and the last one is sent as the trailing
        /// parameter when it needs to be (empty, with spaces, or starting with a colon).
        /// </summary>
        public void WriteMessage(string prefix, string command, params string[] parameters)
        {
            var args = parameters.Where(p => p != null).ToList();
            var line = new StringBuilder();
            if (prefix != null)
            {
                line.Append(':').Append(prefix).Append(' ');
            }
            line.Append(command);
            for (int i = 0; i < args.Count; i++)
            {
                bool trailing = i == args.Count - 1 && (args[i].Length == 0 || args[i].Contains(' ') || args[i][0] == ':');
                line.Append(trailing ? " :" : " ").Append(args[i]);
            }
            lock (writeLock)
            {
                writer.WriteLine(line.ToString());
            }
        }

        private void ReadLoop()
        {
            try
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    try
                    {
                        ReadMessage(line);
                    }
                    catch (Exception ex)
                    {
                        if (Error != null)
                        {
                            Error(this, new IrcErrorEventArgs { Error = ex });
                        }
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (ObjectDisposedException)
            {
            }
            bool dropped = connected;
            Disconnect();
            if (dropped && Disconnected != null)
            {
                Disconnected(this, EventArgs.Empty);
            }
        }

        private void ReadMessage(string line)
        {
            var message = IrcMessage.Parse(line);
            if (RawMessageReceived != null)
            {
                RawMessageReceived(this, new IrcRawMessageEventArgs { Message = message, RawContent = line });
            }

            var p = message.Parameters;
            var nickName = message.Prefix == null ? null : message.Prefix.Split('!')[0];
            bool fromLocalUser = string.Equals(nickName, LocalUser.NickName, StringComparison.OrdinalIgnoreCase);
            IrcChannel channel;
            switch (message.Command.ToUpperInvariant())
            {
                case "PING":
                    WriteMessage(null, "PONG", p.ToArray());
                    break;
                case "001":
                    LocalUser.NickName = p[0];
                    registered = true;
                    if (Registered != null)
                    {
                        Registered(this, EventArgs.Empty);
                    }
                    break;
                case "JOIN":
                    if (fromLocalUser)
                    {
                        LocalUser.OnJoinedChannel(Channels.Add(p[0]));
                    }
                    else if ((channel = Channels.Find(p[0])) != null)
                    {
                        channel.OnUserJoined(nickName);
                    }
                    break;
                case "PART":
                    if ((channel = Channels.Find(p[0])) == null)
                    {
                        break;
                    }
                    if (fromLocalUser)
                    {
                        Channels.Remove(channel);
                        LocalUser.OnLeftChannel(channel);
                    }
                    else
                    {
                        channel.OnUserLeft(nickName);
                    }
                    break;
                case "PRIVMSG":
                    var source = new IrcUser { NickName = nickName };
                    if ((channel = Channels.Find(p[0])) != null)
                    {
                        channel.OnMessageReceived(source, p[1]);
                    }
                    else if (string.Equals(p[0], LocalUser.NickName, StringComparison.OrdinalIgnoreCase))
                    {
                        LocalUser.OnMessageReceived(source, p[1]);
                    }
                    break;
            }
        }

        private static string List(IEnumerable<string> items)
        {
            return items == null ? null : string.Join(",", items);
        }

        protected void SendMessagePassword(string password) { WriteMessage(null, "PASS", password); }
        protected void SendMessageNick(string nickName) { WriteMessage(null, "NICK", nickName); }
        protected void SendMessageUser(string userName, int userMode, string realName) { WriteMessage(null, "USER", userName, userMode.ToString(), "*", realName); }
        protected void SendMessageService(string nickName, string distribution, string description) { WriteMessage(null, "SERVICE", nickName, "*", distribution, "0", "0", description); }
        protected void SendMessageOper(string userName, string password) { WriteMessage(null, "OPER", userName, password); }
        protected void SendMessageQuit(string comment) { WriteMessage(null, "QUIT", comment); }
        protected void SendMessageSquit(string targetServer, string comment) { WriteMessage(null, "SQUIT", targetServer, comment); }
        protected void SendMessageLeaveAll() { WriteMessage(null, "JOIN", "0"); }
        protected void SendMessageJoin(IEnumerable<Tuple<string, string>> channels) { WriteMessage(null, "JOIN", List(channels.Select(c => c.Item1)), List(channels.Select(c => c.Item2))); }
        protected void SendMessageJoin(IEnumerable<string> channels) { WriteMessage(null, "JOIN", List(channels)); }
        protected void SendMessagePart(IEnumerable<string> channels, string comment) { WriteMessage(null, "PART", List(channels), comment); }
        protected void SendMessageChannelMode(string channel, string modes, IEnumerable<string> modeParameters) { WriteMessage(null, "MODE", new[] { channel, modes }.Concat(modeParameters ?? new string[0]).ToArray()); }
        protected void SendMessageTopic(string channel, string topic) { WriteMessage(null, "TOPIC", channel, topic); }
        protected void SendMessageNames(IEnumerable<string> channels, string targetServer) { WriteMessage(null, "NAMES", List(channels), targetServer); }
        protected void SendMessageList(IEnumerable<string> channels, string targetServer) { WriteMessage(null, "LIST", List(channels), targetServer); }
        protected void SendMessageInvite(string channel, string nickName) { WriteMessage(null, "INVITE", nickName, channel); }
        protected void SendMessageKick(string channel, IEnumerable<string> nickNames, string comment) { WriteMessage(null, "KICK", channel, List(nickNames), comment); }
        protected void SendMessageKick(IEnumerable<Tuple<string, string>> channelsUsers, string comment) { WriteMessage(null, "KICK", List(channelsUsers.Select(c => c.Item1)), List(channelsUsers.Select(c => c.Item2)), comment); }
        protected void SendMessagePrivateMessage(IEnumerable<string> targets, string text) { WriteMessage(null, "PRIVMSG", List(targets), text); }
        protected void SendMessageNotice(IEnumerable<string> targets, string text) { WriteMessage(null, "NOTICE", List(targets), text); }
        protected void SendMessageMotd(string targetServer) { WriteMessage(null, "MOTD", targetServer); }
        protected void SendMessageLUsers(string serverMask, string targetServer) { WriteMessage(null, "LUSERS", serverMask, targetServer); }
        protected void SendMessageVersion(string targetServer) { WriteMessage(null, "VERSION", targetServer); }
        protected void SendMessageStats(string query, string targetServer) { WriteMessage(null, "STATS", query, targetServer); }
        protected void SendMessageLinks(string serverMask, string targetServer) { WriteMessage(null, "LINKS", targetServer, serverMask); }
        protected void SendMessageTime(string targetServer) { WriteMessage(null, "TIME", targetServer); }
        protected void SendMessageConnect(string hostName, int port, string targetServer) { WriteMessage(null, "CONNECT", hostName, port.ToString(), targetServer); }
        protected void SendMessageTrace(string targetServer) { WriteMessage(null, "TRACE", targetServer); }
        protected void SendMessageAdmin(string targetServer) { WriteMessage(null, "ADMIN", targetServer); }
        protected void SendMessageInfo(string targetServer) { WriteMessage(null, "INFO", targetServer); }
        protected void SendMessageServlist(string mask, string type) { WriteMessage(null, "SERVLIST", mask, type); }
        protected void SendMessageSquery(string serviceName, string text) { WriteMessage(null, "SQUERY", serviceName, text); }
        protected void SendMessageWho(string mask, bool onlyOperators) { WriteMessage(null, "WHO", mask, onlyOperators ? "o" : null); }
        protected void SendMessageWhoIs(IEnumerable<string> nickNameMasks, string targetServer) { WriteMessage(null, "WHOIS", targetServer, List(nickNameMasks)); }
        protected void SendMessageWhoWas(IEnumerable<string> nickNames, int entriesCount, string targetServer) { WriteMessage(null, "WHOWAS", List(nickNames), entriesCount < 0 ? null : entriesCount.ToString(), targetServer); }
        protected void SendMessageKill(string nickName, string comment) { WriteMessage(null, "KILL", nickName, comment); }
        protected void SendMessagePing(string server, string targetServer) { WriteMessage(null, "PING", server, targetServer); }
        protected void SendMessagePong(string server, string targetServer) { WriteMessage(null, "PONG", server, targetServer); }
        protected void SendMessageAway(string text) { WriteMessage(null, "AWAY", text); }
        protected void SendMessageRehash() { WriteMessage(null, "REHASH"); }
        protected void SendMessageDie() { WriteMessage(null, "DIE"); }
        protected void SendMessageRestart() { WriteMessage(null, "RESTART"); }
        protected void SendMessageUsers(string targetServer) { WriteMessage(null, "USERS", targetServer); }
        protected void SendMessageWallops(string text) { WriteMessage(null, "WALLOPS", text); }
        protected void SendMessageUserHost(IEnumerable<string> nickNames) { WriteMessage(null, "USERHOST", nickNames.ToArray()); }
        protected void SendMessageIsOn(IEnumerable<string> nickNames) { WriteMessage(null, "ISON", nickNames.ToArray()); }
    }

    public class IrcUserRegistrationInfo
    {
        public string NickName { get; set; }
        public string UserName { get; set; }
        public string RealName { get; set; }
    }

    /// <summary>The channels the client is in.</summary>
    public class IrcChannelCollection : IEnumerable<IrcChannel>
    {
        private readonly IrcClient client;
        private readonly List<IrcChannel> channels = new List<IrcChannel>();

        internal IrcChannelCollection(IrcClient client)
        {
            this.client = client;
        }

        public void Join(string channelName)
        {
            client.WriteMessage(null, "JOIN", channelName);
        }

        internal IrcChannel Add(string channelName)
        {
            lock (channels)
            {
                var channel = Find(channelName);
                if (channel == null)
                {
                    channel = new IrcChannel(client) { Name = channelName };
                    channels.Add(channel);
                }
                return channel;
            }
        }

        internal IrcChannel Find(string channelName)
        {
            lock (channels)
            {
                return channels.FirstOrDefault(c => string.Equals(c.Name, channelName, StringComparison.OrdinalIgnoreCase));
            }
        }

        internal void Remove(IrcChannel channel)
        {
            lock (channels)
            {
                channels.Remove(channel);
            }
        }

        public IEnumerator<IrcChannel> GetEnumerator()
        {
            lock (channels)
            {
                return channels.ToList().GetEnumerator();
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class IrcChannel
    {
        private readonly IrcClient client;

        internal IrcChannel(IrcClient client)
        {
            this.client = client;
        }

        public string Name { get; internal set; }

        public event EventHandler<IrcMessageEventArgs> MessageReceived;
        public event EventHandler<IrcChannelUserEventArgs> UserJoined;
        public event EventHandler<IrcChannelUserEventArgs> UserLeft;

        public void Leave(string comment)
        {
            client.WriteMessage(null, "PART", Name, comment);
        }

        internal void OnMessageReceived(IrcUser source, string text)
        {
            if (MessageReceived != null)
            {
                MessageReceived(this, new IrcMessageEventArgs { Source = source, Text = text });
            }
        }

        internal void OnUserJoined(string nickName)
        {
            if (UserJoined != null)
            {
                UserJoined(this, new IrcChannelUserEventArgs { ChannelUser = new IrcChannelUser { User = new IrcUser { NickName = nickName } } });
            }
        }

        internal void OnUserLeft(string nickName)
        {
            if (UserLeft != null)
            {
                UserLeft(this, new IrcChannelUserEventArgs { ChannelUser = new IrcChannelUser { User = new IrcUser { NickName = nickName } } });
            }
        }
    }

    public class IrcUser
    {
        public string NickName { get; set; }

        public override string ToString()
        {
            return NickName;
        }
    }

    public class IrcLocalUser : IrcUser
    {
        private readonly IrcClient client;

        internal IrcLocalUser(IrcClient client)
        {
            this.client = client;
        }

        public event EventHandler<IrcChannelEventArgs> JoinedChannel;
        public event EventHandler<IrcChannelEventArgs> LeftChannel;
        public event EventHandler<IrcMessageEventArgs> MessageReceived;

        public void SendMessage(string target, string text)
        {
            client.WriteMessage(null, "PRIVMSG", target, text);
        }

        internal void OnJoinedChannel(IrcChannel channel)
        {
            if (JoinedChannel != null)
            {
                JoinedChannel(this, new IrcChannelEventArgs { Channel = channel });
            }
        }

        internal void OnLeftChannel(IrcChannel channel)
        {
            if (LeftChannel != null)
            {
                LeftChannel(this, new IrcChannelEventArgs { Channel = channel });
            }
        }

        internal void OnMessageReceived(IrcUser source, string text)
        {
            if (MessageReceived != null)
            {
                MessageReceived(this, new IrcMessageEventArgs { Source = source, Text = text });
            }
        }
    }

    public class IrcChannelUser
    {
        public IrcUser User { get; set; }
    }

    /// <summary>One line from the server: its prefix, command (or numeric) and parameters.</summary>
    public struct IrcMessage
    {
        public string Prefix;
        public string Command;
        public IList<string> Parameters;

        internal static IrcMessage Parse(string line)
        {
            string prefix = null;
            if (line.StartsWith(":"))
            {
                int space = line.IndexOf(' ');
                prefix = line.Substring(1, space - 1);
                line = line.Substring(space + 1);
            }
            int trailing = line.IndexOf(" :");
            var parts = (trailing < 0 ? line : line.Substring(0, trailing)).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            if (trailing >= 0)
            {
                parts.Add(line.Substring(trailing + 2));
            }
            return new IrcMessage { Prefix = prefix, Command = parts[0], Parameters = parts.Skip(1).ToList() };
        }
    }

    public class IrcChannelEventArgs : EventArgs
    {
        public IrcChannel Channel { get; set; }
    }

    public class IrcChannelUserEventArgs : EventArgs
    {
        public IrcChannelUser ChannelUser { get; set; }
    }

    public class IrcMessageEventArgs : EventArgs
    {
        public IrcUser Source { get; set; }
        public string Text { get; set; }
    }

    public class IrcRawMessageEventArgs : EventArgs
    {
        public IrcMessage Message { get; set; }
        public string RawContent { get; set; }
    }

    public class IrcErrorEventArgs : EventArgs
    {
        public Exception Error { get; set; }
    }

    // The types below only name the parameters of handlers that the client declares and never
    // hooks; this stand-in raises no such events.
    public class IrcErrorMessageEventArgs : EventArgs
    {
        public string Message { get; set; }
    }

    public class IrcProtocolErrorEventArgs : EventArgs
    {
    }

    public class IrcChannelListReceivedEventArgs : EventArgs
    {
    }

    public class IrcPingOrPongReceivedEventArgs : EventArgs
    {
    }
}
