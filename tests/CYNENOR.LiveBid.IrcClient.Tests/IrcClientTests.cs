using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using CYNENOR.LiveBid.IrcClient;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xunit;

namespace CYNENOR.LiveBid.IrcClient.Tests
{
    /// <summary>
    /// LiveBidIrcClient against the running ngircd (.ci/start.d/20-ngircd.sh), with a plain IRC
    /// connection in the test playing the auction conductor.
    /// </summary>
    public class IrcClientTests
    {
        private const string Host = "127.0.0.1"; // stubs/ngircd/ngircd.conf
        private const int Port = 16667;
        /// <summary>
        /// System.Random is not thread-safe, so Unique locks it.
        /// </summary>
        private static readonly Random random = new Random();

        private static string Unique(string prefix)
        {
            lock (random)
            {
                // The suffix has five digits, from 10000 to 99998, so Unique("C") gives something
                // like "C12345".
                return prefix + random.Next(10000, 99999);
            }
        }

        // A bidder's nick as the app makes it: <UserCode>||<seconds since midnight>.
        private static string BidderNick()
        {
            // At 12:34:56 the suffix is 45296 (12×3600 + 34×60 + 56), giving for example
            // "B12345||45296".
            return Unique("B") + "||" + (int)DateTime.Now.TimeOfDay.TotalSeconds;
        }

        private static LiveBidIrcClient NewClient()
        {
            return new LiveBidIrcClient { ServerAddress = Host, ServerPort = Port, TimeoutLimitess = 5000 };
        }

        private static T Wait<T>(TaskCompletionSource<T> source)
        {
            // A timeout fails the assertion with this message; results come only from
            // TrySetResult, so Result does not throw here.
            Assert.True(source.Task.Wait(5000), "no event within 5 s");
            return source.Task.Result;
        }

        [Fact]
        public void ClientJoinsALaneAndGetsTheConductorsLotDetail()
        {
            // eventId holds digits only and the lane is "B". Join gets the name without "#", and
            // JoinedChannel reports "#12345_B" split into EventID "12345" and LaneCode "B".
            string eventId = Unique(""), channel = "#" + eventId + "_B";
            var client = NewClient();
            var joined = new TaskCompletionSource<LiveBidLaneEventArgs>();
            var userJoined = new TaskCompletionSource<LiveBidEventArgs>();
            var lotDetail = new TaskCompletionSource<LiveBidEventArgs>();
            // TrySetResult keeps only the first event of each kind and ignores repeats.
            client.JoinedChannel += (c, e) => joined.TrySetResult(e);
            client.OnUserJoined += (c, e) => userJoined.TrySetResult(e);
            client.OnLotDetailMessageReceived += (c, e) => lotDetail.TrySetResult(e);
            try
            {
                client.Connect(BidderNick(), "bidder", "bidder");
                Assert.True(client.IsConnected());

                client.Join(eventId + "_B");
                var lane = Wait(joined);
                Assert.Equal(channel, lane.ChannelName);
                Assert.Equal(eventId, lane.EventID);
                Assert.Equal("B", lane.LaneCode);

                using (var conductor = new Conductor(Unique("C")))
                {
                    // The conductor joins after the client, so the client reports it through
                    // OnUserJoined.
                    conductor.Send("JOIN " + channel);
                    Assert.Equal(conductor.Nick, Wait(userJoined).SenderName);

                    // Sent to the channel, this JSON must reach OnLotDetailMessageReceived as a
                    // typed LotDetailMessage with its fields intact, including the three-element
                    // MessageParameter array.
                    conductor.Send("PRIVMSG " + channel + " :" + JsonConvert.SerializeObject(new LotDetailMessage
                    {
                        LotNo = 12,
                        CurrentPrice = 150000,
                        BidRate = 1000,
                        WinnerCode = "B01",
                        ConductorCode = conductor.Nick,
                        MainStatus = "3",
                        MessageCode = ActivityMessageCode.BidderOfferPrice,
                        MessageParameter = new object[] { "B01", 150000, "I0001" },
                        IsLiveBidItem = true,
                    }));
                    var received = Wait(lotDetail);
                    Assert.Equal(channel, received.ChannelName);
                    Assert.Equal(conductor.Nick, received.SenderName);
                    var message = Assert.IsType<LotDetailMessage>(received.Message);
                    Assert.Equal(12, message.LotNo);
                    Assert.Equal(150000, message.CurrentPrice);
                    Assert.Equal(1000, message.BidRate);
                    Assert.Equal("B01", message.WinnerCode);
                    Assert.Equal("3", message.MainStatus);
                    Assert.Equal(ActivityMessageCode.BidderOfferPrice, message.MessageCode);
                    Assert.Equal(3, message.MessageParameter.Length);
                    Assert.True(message.IsLiveBidItem);
                }
            }
            finally
            {
                client.Disconnect();
            }
        }

        [Fact]
        public void PrivateLoginAndBidTravelBetweenClientAndConductor()
        {
            var client = NewClient();
            var loginSuccess = new TaskCompletionSource<LiveBidEventArgs>();
            client.OnLiveBidLoginSuccessMessageReceived += (c, e) => loginSuccess.TrySetResult(e);
            using (var conductor = new Conductor(Unique("C")))
            {
                try
                {
                    string nick = BidderNick();
                    client.Connect(nick, nick, nick);

                    // Sent to the nick rather than a channel, so the login-success event carries a
                    // null ChannelName.
                    conductor.Send("PRIVMSG " + nick + " :" + JsonConvert.SerializeObject(new LiveBidLoginSuccessMessage()));
                    var login = Wait(loginSuccess);
                    Assert.IsType<LiveBidLoginSuccessMessage>(login.Message);
                    Assert.Null(login.ChannelName);

                    client.SendMessage(conductor.Nick, new BidMessage { LotNo = 12, BidPrice = 151000 });
                    // ":" + nick + "!" matches the prefix of lines the client sends, so other
                    // server traffic is skipped.
                    string line = conductor.WaitFor(":" + nick + "!");
                    // For ":B12345||45296!u@h PRIVMSG C67890 :{...}", the text after "C67890 " is
                    // ":{...}", and TrimStart leaves the JSON.
                    string text = line.Substring(line.IndexOf(conductor.Nick + " ") + conductor.Nick.Length + 1).TrimStart(':');
                    // The JSON names its own type in a "Type" field; the test resolves that name
                    // and deserializes to it to check the bid's class and values.
                    var type = Type.GetType((string)JObject.Parse(text)["Type"]);
                    var bid = Assert.IsType<BidMessage>(JsonConvert.DeserializeObject(text, type));
                    Assert.Equal(12, bid.LotNo);
                    Assert.Equal(151000, bid.BidPrice);
                }
                finally
                {
                    client.Disconnect();
                }
            }
        }

        [Fact]
        public void LeavingALanePartsTheChannel()
        {
            string channel = "#" + Unique("") + "_A";
            var client = NewClient();
            using (var conductor = new Conductor(Unique("C")))
            {
                try
                {
                    string nick = BidderNick();
                    client.Connect(nick, nick, nick);
                    conductor.Send("JOIN " + channel);
                    // Waiting for the conductor's own JOIN echo makes sure the channel exists
                    // before the client joins; the next wait catches the client's JOIN.
                    conductor.WaitFor(" JOIN ");
                    client.Join(channel);
                    conductor.WaitFor(":" + nick + "!");

                    Assert.True(client.Leave(channel, "bye"));
                    // Leave must return true, send PART for the channel, and forget the channel so
                    // GetChannel returns null.
                    Assert.Contains("PART " + channel, conductor.WaitFor(":" + nick + "!"));
                    Assert.Null(client.GetChannel(channel));
                }
                finally
                {
                    client.Disconnect();
                }
            }
        }

        [Fact]
        public void AJoinTheServerRefusesTimesOutWithLiveBidIrcException()
        {
            var client = NewClient();
            // Lowered from 5000 so the refused join fails sooner.
            client.TimeoutLimitess = 1000;
            try
            {
                string nick = BidderNick();
                client.Connect(nick, nick, nick);

                // ngircd answers a channel name over 50 characters with 403 and no JOIN.
                var ex = Assert.Throws<LiveBidIrcException>(() => client.Join(new string('1', 60) + "_C"));
                // The requested name is "#" plus 62 characters. With no JOIN reply the client runs
                // into its timeout and throws this fixed message.
                Assert.Equal("Unable to join the auction channel.", ex.Message);
            }
            finally
            {
                client.Disconnect();
            }
        }

        [Fact]
        public void ANickInUseRaisesLiveBidIrcException()
        {
            var client = NewClient();
            // The conductor registers a bidder-style nick first, so the client's Connect with the
            // same nick gets reply 433 (nickname in use), which the exception message includes.
            using (var conductor = new Conductor(Unique("B") + "||1"))
            {
                try
                {
                    var ex = Assert.Throws<LiveBidIrcException>(() => client.Connect(conductor.Nick, "bidder", "bidder"));
                    Assert.Contains(" 433 ", ex.Message);
                }
                finally
                {
                    client.Dispose();
                }
            }
        }

        [Fact]
        public void AConnectionTheServerDropsIsReportedAtOnce()
        {
            var client = NewClient();
            var disconnected = new TaskCompletionSource<bool>();
            client.onIrcDisconnected += (c, e) => disconnected.TrySetResult(true);
            string nick = BidderNick();
            client.Connect(nick, nick, nick);
            using (var conductor = new Conductor(Unique("C")))
            {
                // Reply 381 confirms operator rights, which KILL needs. Killing the bidder's nick
                // makes the server close its connection, and onIrcDisconnected must fire within 5
                // s.
                conductor.Send("OPER conductor conductor");
                conductor.WaitFor(" 381 ");
                conductor.Send("KILL " + nick + " :dropped");
                Assert.True(Wait(disconnected));
            }
        }

        /// <summary>A plain IRC connection: registers, answers PING and queues the other lines.</summary>
        private sealed class Conductor : IDisposable
        {
            private readonly TcpClient tcp;
            private readonly StreamWriter writer;
            /// <summary>
            /// Filled by the reader thread and drained by WaitFor; lines that WaitFor passes over
            /// are discarded.
            /// </summary>
            private readonly BlockingCollection<string> lines = new BlockingCollection<string>();

            public Conductor(string nick)
            {
                Nick = nick;
                tcp = new TcpClient(Host, Port);
                var reader = new StreamReader(tcp.GetStream(), Encoding.UTF8);
                // No byte-order mark, CRLF line ends as IRC uses them, and AutoFlush so each Send
                // reaches the server at once.
                writer = new StreamWriter(tcp.GetStream(), new UTF8Encoding(false)) { NewLine = "\r\n", AutoFlush = true };
                // The background reader ends when the stream closes or when Dispose makes a read
                // throw IOException, and it does not keep the test process alive.
                new Thread(() =>
                {
                    try
                    {
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            // PING is answered from the reader thread, which is why Send locks the
                            // writer against the test thread writing at the same time.
                            if (line.StartsWith("PING ")) Send("PONG " + line.Substring(5));
                            else lines.Add(line);
                        }
                    }
                    catch (IOException)
                    {
                    }
                }) { IsBackground = true }.Start();
                // Registers with NICK and USER, then blocks until the 001 welcome, so the
                // constructor returns a registered connection.
                Send("NICK " + nick);
                Send("USER conductor 0 * :conductor");
                WaitFor(" 001 ");
            }

            public string Nick { get; private set; }

            public void Send(string line)
            {
                lock (writer)
                {
                    writer.WriteLine(line);
                }
            }

            public string WaitFor(string part)
            {
                string line;
                // The 5 s limit applies to each line, not to the whole search, so unrelated lines
                // that keep arriving extend the wait.
                while (lines.TryTake(out line, 5000))
                {
                    if (line.Contains(part)) return line;
                }
                throw new TimeoutException("no line with " + part);
            }

            public void Dispose()
            {
                // Closing the socket ends the reader thread and the conductor's session on the
                // server.
                tcp.Close();
            }
        }
    }
}
