/*
 * Wraps an IrcDotNet client so a live-bidding application can exchange JSON-encoded LiveBidMessage
 * objects over IRC channels and private messages. Connect registers with the server and blocks
 * until registration succeeds or TimeoutLimitess runs out. It then starts a one-shot watchdog
 * timer that every incoming raw line rearms: twenty seconds of silence sends a ping, and a second
 * silent interval tears the connection down and raises onIrcDisconnected. Join and Leave also
 * block until the library reports the channel event. MessageReceived parses incoming text,
 * rebuilds the concrete message type named in its JSON, and routes it to one of the typed events.
 * Connect must run before most other members, since they use the client it creates.
 */
using IrcDotNet;
using CYNENOR.LiveBid.Core;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Timers;
using CYNENOR.LiveBid.IrcClient;

namespace CYNENOR.LiveBid.IrcClient
{
    public class LiveBidIrcClient : IDisposable
    {
        /// <summary>
        /// Sent as the two arguments of the OPER command in ircClient_Registered right after
        /// registration.
        /// </summary>
        private const string operUser = "OPER_USER_PLACEHOLDER";
        private const string operPass = "OPER_PASSWORD_PLACEHOLDER";
        /// <summary>
        /// Created fresh by each Connect call and disposed by Disconnect; it is null before the
        /// first Connect.
        /// </summary>
        private IrcDotNet.IrcClient ircClient = null;
        public static string NickName = "LiveBidTemp";
        public static string ChannelName = "ChannelTemp";
        /// <summary>
        /// One-shot watchdog, created only after a successful registration in Connect; it stays
        /// null when registration times out, which the try block in Disconnect tolerates.
        /// </summary>
        private System.Timers.Timer connectionCheckerTimer;

        /// <summary>
        /// Milliseconds that Connect and Join wait for the server's registration or join event;
        /// with the default 0 the wait returns at once unless the event is already signalled, and
        /// Timeout.Infinite (-1) waits without limit.
        /// </summary>
        public int TimeoutLimitess { get; set; }
        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public IrcDotNet.IrcClient IrcClient { get { return ircClient; } }
        public event LiveBidMessageHandler OnAnnounceMessageReceived;
        public event LiveBidMessageHandler OnLotDetailMessageReceived;
        public event LiveBidMessageHandler OnAuctionInfoMessageReceived;
        public event LiveBidMessageHandler OnBidMessageReceived;
        public event LiveBidMessageHandler OnFailedBiddingMessageReceived;
        public event LiveBidMessageHandler OnRequestDetailMessageReceived;
        public event LiveBidMessageHandler OnUserStatusMessageReceived;
        public event LiveBidMessageHandler OnRequestUserTokenMessageReceived;
        public event LiveBidMessageHandler OnLiveBidLoginFailedMessageReceived;
        public event LiveBidMessageHandler OnLiveBidLoginSuccessMessageReceived;
        public event LiveBidMessageHandler OnUserJoined;
        public event LiveBidMessageHandler OnUserLeft;
        /// <summary>
        /// Raised by checkConnectionFailed after teardown, whether the cause is a watchdog timeout,
        /// a registration timeout or the library's Disconnected event.
        /// </summary>
        public event EventHandler onIrcDisconnected;
        public event LiveBidJoinedChannelHandler JoinedChannel;

        /// <summary>
        /// Maps each caller-supplied raw handler to the wrapper lambda actually subscribed on the
        /// IrcDotNet client, so RemoveRawMessageReceived can unsubscribe that same wrapper
        /// instance; a newly built lambda would not match it.
        /// </summary>
        public IDictionary<RawMessageDelegate, EventHandler<IrcRawMessageEventArgs>> rawMessageDelegates = new Dictionary<RawMessageDelegate, EventHandler<IrcRawMessageEventArgs>>();


        public delegate void LiveBidJoinedChannelHandler(LiveBidIrcClient ircClient, LiveBidLaneEventArgs eventArgs);
        public delegate void LiveBidMessageHandler(LiveBidIrcClient ircClient, LiveBidEventArgs eventArgs);
        public delegate void RawMessageDelegate(object sender, RawMessageEventArgs e);

        public LiveBidIrcClient()
        {
        }

        /// <summary>
        /// First watchdog stage: after 20 seconds without any raw line, it pings the server and
        /// rearms the one-shot timer with the second-stage handler. The remove-then-add pairs leave
        /// exactly one handler attached, because removing an unattached handler does nothing.
        /// </summary>
        private void ConnectionCheckerTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            ircClient.Ping();
            connectionCheckerTimer.Elapsed -= ConnectionCheckerTimer_Elapsed;
            connectionCheckerTimer.Elapsed -= ConnectionCheckerTimer_ElapsedAfterPing;
            connectionCheckerTimer.Elapsed += ConnectionCheckerTimer_ElapsedAfterPing;
            connectionCheckerTimer.Start();
        }

        /// <summary>
        /// Second watchdog stage: reached only if no raw line, including the ping's reply, arrived
        /// within another 20 seconds; otherwise ircClient_RawMessageReceived would have swapped the
        /// first stage back in.
        /// </summary>
        private void ConnectionCheckerTimer_ElapsedAfterPing(object sender, ElapsedEventArgs e)
        {
            checkConnectionFailed(this, null);
        }

        /// <summary>
        /// Disconnect failures are swallowed so that onIrcDisconnected is still raised even when
        /// teardown throws.
        /// </summary>
        public void checkConnectionFailed(object sender, EventArgs e)
        {
            try
            {
                Disconnect();
            }
            catch (Exception)
            {
            }

            onIrcDisconnected(this, null);
        }
        /// <summary>
        /// Adds a raw-line listener that receives a RawMessageEventArgs whose Message and
        /// RawContent both carry the unparsed line. Registering the same delegate a second time is
        /// ignored, so it fires once per line.
        /// </summary>
        public void SetRawMessageReceived(RawMessageDelegate rawMessageDelegate)
        {
            try
            {
                EventHandler<IrcRawMessageEventArgs> caller = (sender, e) =>
                {
                    RawMessageEventArgs rxe = new RawMessageEventArgs();
                    rxe.Message = e.RawContent;
                    rxe.RawContent = e.RawContent;
                    rawMessageDelegate.Invoke(this, rxe);
                };

                if (!rawMessageDelegates.ContainsKey(rawMessageDelegate))
                {
                    ircClient.RawMessageReceived += caller;
                    rawMessageDelegates.Add(rawMessageDelegate, caller);
                }
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.Message + ex.StackTrace, "Exception");
            }
        }

        /// <summary>
        /// Unsubscribes the wrapper recorded by SetRawMessageReceived; a delegate that was never
        /// registered is a no-op.
        /// </summary>
        public void RemoveRawMessageReceived(RawMessageDelegate rawMessageDelegate)
        {
            try
            {
                if (rawMessageDelegates.ContainsKey(rawMessageDelegate))
                {
                    EventHandler<IrcRawMessageEventArgs> caller = rawMessageDelegates[rawMessageDelegate];
                    ircClient.RawMessageReceived -= caller;
                    rawMessageDelegates.Remove(rawMessageDelegate);
                }
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.Message + ex.StackTrace, "Exception");
            }
        }

        /// <summary>
        /// Prefixes '#' when it is missing, so "lane1" becomes "#lane1" and "#lane1" is returned
        /// unchanged. A null name raises inside the try, is logged, and null is returned.
        /// </summary>
        public string GetValidChannelName(string channelName)
        {
            try
            {
                if (!channelName.StartsWith("#"))
                {
                    channelName = "#" + channelName;
                }
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.Message + ex.StackTrace, "Exception");
            }
            return channelName;
        }

        public IrcChannel GetChannel(string channelName)
        {
            IrcChannel channel = null;
            try
            {
                channelName = GetValidChannelName(channelName);
                // Matches case-insensitively by upper-casing both names; First throws when no
                // joined channel matches, and the catch turns that into a null result.
                channel = ircClient.Channels.First(c => c.Name.ToUpper() == channelName.ToUpper());
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.Message + ex.StackTrace, "Exception");
            }
            return channel;
        }

        /// <summary>
        /// Builds a new IrcDotNet client, subscribes its handlers and connects without SSL. It then
        /// blocks the calling thread until the Registered event fires or TimeoutLimitess elapses.
        /// </summary>
        public void Connect(string nickName, string userName, string realName)
        {
            ircClient = new IrcDotNet.IrcClient();
            ircClient.Error += new EventHandler<IrcErrorEventArgs>(ircClient_Error);
            ircClient.Disconnected += new EventHandler<EventArgs>(ircClient_Disconnected);
            ircClient.RawMessageReceived += new EventHandler<IrcRawMessageEventArgs>(ircClient_RawMessageReceived);
            using (var registeredEvent = new ManualResetEvent(false))
            {
                EventHandler<EventArgs> caller = (s, e) =>
                {
                    registeredEvent.Set();
                };

                // Attached before Connect so that a Registered event raised quickly on the
                // library's thread still sets the wait handle; ircClient_Registered on the next
                // line stays attached permanently.
                ircClient.Registered += caller;
                ircClient.Registered += new EventHandler<EventArgs>(ircClient_Registered);
                LogUtil.LogInfo("Connect IRC with ServerAddress=" + ServerAddress + ",port=" + ServerPort.ToString() + ",nickname=" + nickName + ",username=" + userName + ",realname=" + realName, "Connect to IRC");
                ircClient.Connect(ServerAddress, ServerPort, false, new IrcUserRegistrationInfo()
                {
                    NickName = nickName,
                    UserName = userName,
                    RealName = realName,
                });

                // On timeout the connection is torn down through checkConnectionFailed, and
                // onIrcDisconnected is raised instead of an exception reaching the caller.
                if (!registeredEvent.WaitOne(TimeoutLimitess))
                {
                    ircClient.Registered -= caller;
                    LogUtil.LogError("Unable To Connect To Irc Server", "TimeOut");
                    checkConnectionFailed(this, null);
                }
                else
                {
                    ircClient.Registered -= caller;
                    // AutoReset false makes each Start yield a single Elapsed after 20000 ms, and
                    // ircClient_RawMessageReceived restarts the timer on every incoming line.
                    connectionCheckerTimer = new System.Timers.Timer();
                    connectionCheckerTimer.AutoReset = false;
                    connectionCheckerTimer.Interval = 20000;
                    connectionCheckerTimer.Elapsed += ConnectionCheckerTimer_Elapsed;
                    connectionCheckerTimer.Start();
                }
            }
        }

        /// <summary>
        /// Disposes the watchdog, then detaches ircClient_Disconnected before disconnecting, so the
        /// resulting Disconnected event does not call checkConnectionFailed and raise
        /// onIrcDisconnected a second time.
        /// </summary>
        public void Disconnect()
        {
            try
            {
                connectionCheckerTimer.Dispose();
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.Message + ex.StackTrace, "");
            }
            ircClient.Disconnected -= ircClient_Disconnected;
            ircClient.Disconnect();
            IrcClient.Dispose();
        }

        /// <summary>
        /// Joins the channel and blocks until the local user's JoinedChannel event reports it. If
        /// TimeoutLimitess passes first, it throws LiveBidIrcException with the
        /// UnableToJoinAuctionChannel resource text.
        /// </summary>
        public void Join(string channelName)

        {
            channelName = GetValidChannelName(channelName);
            using (var joinEvent = new ManualResetEvent(false))
            {
                IrcChannel joiningChannel;
                joiningChannel = null;
                EventHandler<IrcChannelEventArgs> caller = (s, e) =>
                {
                    // Only the requested channel releases the wait; the comparison here is
                    // case-sensitive, unlike the one in GetChannel.
                    if (e.Channel.Name == channelName)
                    {
                        joiningChannel = e.Channel;
                        // Subscribed here, before the next line is read, so that a message sent
                        // right after the join (the lane's current lot) is not lost.
                        joiningChannel.MessageReceived += new EventHandler<IrcMessageEventArgs>(MessageReceived);
                        // UserJoined and UserLeft forward membership changes as OnUserJoined and
                        // OnUserLeft.
                        joiningChannel.UserJoined += new EventHandler<IrcChannelUserEventArgs>(UserJoined);
                        joiningChannel.UserLeft += new EventHandler<IrcChannelUserEventArgs>(UserLeft);
                        joinEvent.Set();
                    }
                };

                ircClient.LocalUser.JoinedChannel += caller;
                LogUtil.LogInfo("Join channelName=" + channelName, "Join IRC Channel");
                ircClient.Channels.Join(channelName);
                if (!joinEvent.WaitOne(TimeoutLimitess))
                {
                    ircClient.LocalUser.JoinedChannel -= caller;
                    LogUtil.LogError("UnableToJoinAuctionChannel", "TimeOut");
                    throw new LiveBidIrcException(Resources.UnableToJoinAuctionChannel);
                }
                else
                {
                    ircClient.LocalUser.JoinedChannel -= caller;
                }
            }
        }

        /// <summary>
        /// Leaves a joined channel and waits a fixed 10 seconds, independent of TimeoutLimitess,
        /// for LeftChannel; it returns false on timeout and true once the server confirms.
        /// </summary>
        public bool Leave(string channelName, string comment)

        {
            channelName = GetValidChannelName(channelName);
            using (var disconnectionEvent = new ManualResetEvent(false))
            {
                var leavingChannel = GetChannel(channelName);
                EventHandler<IrcChannelEventArgs> caller = (s, e) =>
                {
                    if (e.Channel.Name == channelName)
                    {
                        leavingChannel = e.Channel;
                        disconnectionEvent.Set();
                    }
                };

                ircClient.LocalUser.LeftChannel += caller;
                LogUtil.LogInfo("Leave channel comment=" + comment, "Leave channel");
                leavingChannel.Leave(comment);
                if (!disconnectionEvent.WaitOne(10000))
                {
                    ircClient.LocalUser.LeftChannel -= caller;
                    return false;
                }
                else
                {
                    ircClient.LocalUser.LeftChannel -= caller;
                    // Removing a newly created delegate works because delegates compare equal by
                    // target and method, so this detaches the MessageReceived handler that Join
                    // attached.
                    leavingChannel.MessageReceived -= new System.EventHandler<IrcMessageEventArgs>(MessageReceived);
                    return true;
                }
            }
        }

        /// <summary>
        /// Serializes the message with Json.NET and sends the JSON text to a channel or nick. The
        /// lock on this instance orders sends against message dispatch, and failures are logged
        /// rather than thrown.
        /// </summary>
        public void SendMessage(string target, LiveBidMessage liveBidMessage)
        {
            lock (this)
            {
                try
                {
                    string data = JsonConvert.SerializeObject(liveBidMessage);
                    ircClient.LocalUser.SendMessage(target, data);

                    LogUtil.LogInfo(data, "MessageSent");
                }
                catch (Exception ex)
                {
                    LogUtil.LogWarning(ex.Message + ex.StackTrace, "Exception");
                }
            }
        }

        /// <summary>
        /// Sends the text unchanged; unlike the object overload, a failure logs only the exception
        /// message and not the stack trace.
        /// </summary>
        public void SendMessage(string target, string message)
        {
            lock (this)
            {
                try
                {
                    ircClient.LocalUser.SendMessage(target, message);

                    LogUtil.LogInfo(message, "MessageSent");
                }
                catch (Exception ex)
                {
                    LogUtil.LogWarning(ex.Message, "Exception");
                }
            }
        }

        /// <summary>
        /// Dispatches incoming JSON text to the typed event for its message class. The "Type"
        /// property must name a type that Type.GetType can resolve and that derives from
        /// LiveBidMessage; anything else is logged and dropped, and invalid JSON lands in the
        /// catch. Handlers run while this instance is locked, which blocks SendMessage on other
        /// threads until they return, though the same thread may re-enter.
        /// </summary>
        protected virtual void MessageReceived(object sender, IrcDotNet.IrcMessageEventArgs e)
        {
            lock (this)
            {
                try
                {
                    LogUtil.LogInfo(e.Text, "MessageReceived");
                    var jsonObject = JObject.Parse(e.Text);
                    var typeStr = Convert.ToString(jsonObject["Type"]);
                    var messageType = Type.GetType(typeStr);
                    if (messageType == null || !typeof(LiveBidMessage).IsAssignableFrom(messageType))
                    {
                        LogUtil.LogWarning("Unsupported message type: " + typeStr, "Exception");
                        return;
                    }
                    LiveBidMessage liveBidMessage = (LiveBidMessage)JsonConvert.DeserializeObject(e.Text, messageType);
                    LiveBidEventArgs eventArgs = new LiveBidEventArgs
                    {
                        Message = liveBidMessage,
                        SenderName = Convert.ToString(e.Source),
                    };

                    // Any sender that is not a channel leaves ChannelName unset.
                    if (sender is IrcChannel)
                    {
                        var ch = (IrcChannel)sender;
                        eventArgs.ChannelName = ch.Name;
                    }

                    // The first matching 'is' test wins, so a message class deriving from one
                    // earlier in this chain goes to the earlier event; classes not listed raise no
                    // event.
                    if (liveBidMessage is AnnounceMessage)
                    {
                        if (OnAnnounceMessageReceived != null)
                        {
                            OnAnnounceMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is LotDetailMessage)
                    {
                        if (OnLotDetailMessageReceived != null)
                        {
                            OnLotDetailMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is AuctionInfoMessage)
                    {
                        if (OnAuctionInfoMessageReceived != null)
                        {
                            OnAuctionInfoMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is BidMessage)
                    {
                        if (OnBidMessageReceived != null)
                        {
                            OnBidMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is FailedBiddingMessage)
                    {
                        if (OnFailedBiddingMessageReceived != null)
                        {
                            OnFailedBiddingMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is RequestDetailMessage)
                    {
                        if (OnRequestDetailMessageReceived != null)
                        {
                            OnRequestDetailMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is UserStatusMessage)
                    {
                        if (OnUserStatusMessageReceived != null)
                        {
                            OnUserStatusMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is RequestUserTokenMessage)
                    {
                        if (OnRequestUserTokenMessageReceived != null)
                        {
                            OnRequestUserTokenMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is LiveBidLoginFailedMessage)
                    {
                        if (OnLiveBidLoginFailedMessageReceived != null)
                        {
                            OnLiveBidLoginFailedMessageReceived(this, eventArgs);
                        }
                    }
                    else if (liveBidMessage is LiveBidLoginSuccessMessage)
                    {
                        if (OnLiveBidLoginSuccessMessageReceived != null)
                        {
                            OnLiveBidLoginSuccessMessageReceived(this, eventArgs);
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogUtil.LogWarning(ex.ToString(), "Exception");
                }
            }
        }

        public bool IsConnected()
        {
            return ircClient.IsConnected;
        }

        /// <summary>
        /// Disposes only the IrcDotNet client and does nothing before Connect; only Disconnect
        /// disposes the watchdog timer.
        /// </summary>
        public void Dispose()
        {
            ircClient?.Dispose();
        }

        /// <summary>
        /// Runs once the server accepts registration. It attaches the join and private-message
        /// handlers to the local user, then requests operator status with OPER and the two
        /// constants; any failure is ignored.
        /// </summary>
        private void ircClient_Registered(object sender, EventArgs e)
        {
            try
            {
                ircClient.LocalUser.JoinedChannel += new EventHandler<IrcChannelEventArgs>(LocalUser_JoinedChannel);
                ircClient.LocalUser.MessageReceived += new EventHandler<IrcMessageEventArgs>(MessageReceived);
                ircClient.WriteMessage(null, "oper", new string[] { operUser, operPass });
            }
            catch
            {
            }
        }

        private void ircClient_ConnectFailed(object sender, IrcErrorEventArgs e)
        {
        }

        /// <summary>
        /// Errors reported by the library reach this handler but are not acted on.
        /// </summary>
        private void ircClient_Error(object sender, IrcErrorEventArgs e)
        {
        }

        /// <summary>
        /// Fires when the connection drops without Disconnect having detached it first, and routes
        /// the loss through checkConnectionFailed.
        /// </summary>
        void ircClient_Disconnected(object sender, EventArgs e)
        {
            checkConnectionFailed(this, null);
        }

        /// <summary>
        /// Derives the lane identity from the channel name: "#EV1_A" becomes EventID "EV1" and
        /// LaneCode "A", and any parts after a second underscore are ignored. A name without '_'
        /// fails on index 1 and is logged, so JoinedChannel is not raised for it.
        /// </summary>
        void LocalUser_JoinedChannel(object sender, IrcChannelEventArgs e)
        {
            lock (this)
            {
                try
                {
                    var channelInfoSplitted = e.Channel.Name.Replace("#", string.Empty).Split('_');
                    LiveBidLaneEventArgs eventArgs = new LiveBidLaneEventArgs
                    {
                        ChannelName = e.Channel.Name,
                        EventID = channelInfoSplitted[0],
                        LaneCode = channelInfoSplitted[1],
                    };

                    if (JoinedChannel != null)
                    {
                        JoinedChannel(this, eventArgs);
                    }
                }
                catch (Exception ex)
                {
                    LogUtil.LogWarning(ex.ToString(), "Exception");
                }
            }
        }

        void ircClient_ProtocolError(object sender, IrcProtocolErrorEventArgs e)
        {

        }

        void ircClient_ClientInfoReceived(object sender, EventArgs e)
        {

        }

        void ircClient_ChannelListReceived(object sender, IrcChannelListReceivedEventArgs e)
        {

        }

        //Error Message
        void ircClient_ErrorMessageReceived(object sender, IrcErrorMessageEventArgs e)
        {
            LogUtil.LogInfo(e.Message, " Error Message Received");
        }

        void ircClient_RawMessageSent(object sender, IrcRawMessageEventArgs e)
        {
            LogUtil.LogInfo(e.RawContent, " Raw Message Sent");
        }

        /// <summary>
        /// Every incoming line counts as proof of life: the watchdog is stopped and rearmed with
        /// the first-stage handler, so a reply to the ping cancels the pending teardown.
        /// </summary>
        void ircClient_RawMessageReceived(object sender, IrcRawMessageEventArgs e)
        {
            // Restart Timer
            if (connectionCheckerTimer != null)
            {
                connectionCheckerTimer.Stop();
                connectionCheckerTimer.Elapsed -= ConnectionCheckerTimer_ElapsedAfterPing;
                connectionCheckerTimer.Elapsed -= ConnectionCheckerTimer_Elapsed;
                connectionCheckerTimer.Elapsed += ConnectionCheckerTimer_Elapsed;
                connectionCheckerTimer.Start();
            }
            LogUtil.LogInfo(e.RawContent, " Raw Message Received");

            // Identifier
            var responseCode = e.Message.Command;
            // 433 = NickName Is Already Exists
            if (Convert.ToString((int)IrcCommand.NickName_433).Equals(responseCode))
            {
                throw new LiveBidIrcException(e.RawContent);
            }
        }

        void ircClient_PingReceived(object sender, IrcPingOrPongReceivedEventArgs e)
        {
        }

        #region Event Method

        /// <summary>
        /// Raises OnUserJoined with only SenderName set to the joining nick; Message and
        /// ChannelName stay unset, so handlers cannot tell the channel from these arguments.
        /// </summary>
        protected virtual void UserJoined(object sender, IrcChannelUserEventArgs e)
        {
            try
            {
                if (OnUserJoined != null)
                {
                    OnUserJoined(this, new LiveBidEventArgs
                    {
                        SenderName = e.ChannelUser.User.NickName,
                    });
                }
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.ToString(), "Exception");
            }
        }

        /// <summary>
        /// Mirrors UserJoined for departures, raising OnUserLeft with the leaving nick.
        /// </summary>
        protected virtual void UserLeft(object sender, IrcChannelUserEventArgs e)
        {
            try
            {
                if (OnUserLeft != null)
                {
                    OnUserLeft(this, new LiveBidEventArgs
                    {
                        SenderName = e.ChannelUser.User.NickName,
                    });
                }
            }
            catch (Exception ex)
            {
                LogUtil.LogWarning(ex.ToString(), "Exception");
            }
        }

        #endregion

    }
}
