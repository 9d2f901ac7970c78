// Stand-in for the LiveBid auction conductor: an IRC client (raw TCP) on the configured IRC server under the
// ConductorCode it announces. It checks each LiveBid user's token (RequestUserTokenMessage/ResponseTokenMessage),
// joins #ChannelTemp and today's lane channels, and runs each lane's lots from the data file, answering the
// bidders' messages with the project's own IRC message classes as JSON.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CYNENOR.LiveBid.IrcClient;
using CYNENOR.LiveBid.Models;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace LiveBidServer
{
    public class Conductor
    {
        private static readonly string TempChannel = "#" + LiveBidIrcClient.ChannelName;

        private class Lane
        {
            public LaneEvent Event;
            public string Channel;
            public List<AuctionItem> Items;
            public double BidRate;
            public int Index;
            public decimal Price, BuyerPrice, ApprovePrice;
            public string Winner;
            public LiveBidMessageStatus Main;
            public LiveBidMessageSubStatus Sub;
            public ActivityMessageCode Code;
            public object[] Parameters;
            public Timer Timer;
            public Action Next;
            public AuctionItem Item => Items[Index];
        }

        private readonly LiveBidStore store;
        private readonly ConductorSettings settings;
        private readonly string nick;
        private readonly object key = new object();
        private readonly Dictionary<string, string> loggedIn = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, HashSet<string>> members = new Dictionary<string, HashSet<string>>(StringComparer.OrdinalIgnoreCase);
        private readonly List<Lane> lanes = new List<Lane>();
        private StreamWriter writer;
        private int announcementKey;

        public Conductor(LiveBidStore store)
        {
            this.store = store;
            settings = store.Data.Conductor;
            nick = settings.ConductorCode;
            foreach (LaneEvent laneEvent in store.Data.Lanes)
            {
                var lane = new Lane
                {
                    Event = laneEvent,
                    Channel = "#" + laneEvent.AuctionEventID + "_" + laneEvent.AuctionEventLaneCode,
                    Items = store.Data.Items.Where(i => i.AuctionEventLaneID == laneEvent.AuctionEventLaneID).OrderBy(i => i.LotNo).ToList(),
                    BidRate = store.Data.BidRates[laneEvent.AuctionEventLaneID],
                };
                lane.Timer = new Timer(_ => { lock (key) { lane.Next?.Invoke(); } });
                lanes.Add(lane);
            }
        }

        public void Start()
        {
            new Thread(Run) { IsBackground = true }.Start();
        }

        public bool IsLoggedIn(string userCode)
        {
            lock (key)
            {
                return loggedIn.Values.Any(u => string.Equals(u, userCode, StringComparison.OrdinalIgnoreCase));
            }
        }

        private void Run()
        {
            while (true)
            {
                try
                {
                    var configuration = store.Data.Configuration;
                    using (var client = new TcpClient(configuration.IrcServerAddress, configuration.IrcServerPort))
                    using (var reader = new StreamReader(client.GetStream(), new UTF8Encoding(false)))
                    {
                        lock (key)
                        {
                            writer = new StreamWriter(client.GetStream(), new UTF8Encoding(false)) { NewLine = "\r\n", AutoFlush = true };
                            Write("NICK " + nick);
                            Write("USER conductor 0 * :LiveBid conductor");
                        }
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            lock (key)
                            {
                                try
                                {
                                    Handle(line);
                                }
                                catch (Exception e)
                                {
                                    Console.Error.WriteLine("Conductor: " + e.Message + " on " + line);
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine("Conductor: " + e.Message);
                }
                lock (key)
                {
                    writer = null;
                    loggedIn.Clear();
                    members.Clear();
                    lanes.ForEach(l => l.Next = null);
                }
                Thread.Sleep(2000);
            }
        }

        private void Write(string line)
        {
            // ngircd drops a client that sends a line over 512 bytes (with CR LF); it forwards the line
            // with the sender's prefix (":<nick>!~conductor@<host> "), which must fit too.
            if (Encoding.UTF8.GetByteCount(line) + 2 + 64 > 512)
            {
                Console.Error.WriteLine("Conductor: line over 512 bytes not sent: " + line);
                return;
            }
            writer?.WriteLine(line);
        }

        private void Send(string target, LiveBidMessage message)
        {
            Write("PRIVMSG " + target + " :" + JsonConvert.SerializeObject(message));
        }

        private void Handle(string line)
        {
            string prefix = null, trailing = null;
            if (line.StartsWith(":"))
            {
                prefix = line.Substring(1, line.IndexOf(' ') - 1);
                line = line.Substring(line.IndexOf(' ') + 1);
            }
            int colon = line.IndexOf(" :");
            if (colon >= 0)
            {
                trailing = line.Substring(colon + 2);
                line = line.Substring(0, colon);
            }
            string[] args = line.Split(' ', StringSplitOptions.RemoveEmptyEntries);
            string sender = prefix?.Split('!')[0];
            string target = args.Length > 1 ? args[1] : trailing;

            switch (args[0])
            {
                case "PING":
                    Write("PONG :" + trailing);
                    break;
                case "001":
                    Write("OPER " + settings.IrcOperName + " " + settings.IrcOperPassword);
                    Write("MODE " + nick + " +cF");
                    Write("JOIN " + TempChannel);
                    lanes.ForEach(l => Write("JOIN " + l.Channel));
                    break;
                case "NOTICE":
                    // Connect notices (user mode +c): "Client connecting: <nick> (<user>@<host>) ...".
                    if (trailing != null && trailing.StartsWith("Client connecting: "))
                    {
                        Send(trailing.Split(' ')[2], new RequestUserTokenMessage { SenderName = nick });
                    }
                    else if (trailing != null && trailing.StartsWith("Client exiting: "))
                    {
                        Left(trailing.Split(' ')[2], null);
                    }
                    break;
                case "JOIN":
                    Joined(sender, target);
                    break;
                case "PART":
                    Left(sender, target);
                    break;
                case "QUIT":
                    Left(sender, null);
                    break;
                case "PRIVMSG":
                    if (target == nick && trailing != null && trailing.StartsWith("{"))
                    {
                        Received(sender, trailing);
                    }
                    break;
            }
        }

        private void Joined(string who, string channel)
        {
            Lane lane = lanes.FirstOrDefault(l => l.Channel == channel);
            if (who == nick)
            {
                if (lane != null)
                {
                    EnterLot(lane);
                }
                return;
            }
            if (!members.ContainsKey(channel))
            {
                members[channel] = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            }
            members[channel].Add(who);
            string userCode;
            if (!loggedIn.TryGetValue(who, out userCode))
            {
                return;
            }
            if (lane != null)
            {
                // A registered bidder (an "I" bid number for the event) may bid in the lane.
                Send(who, new UserStatusMessage
                {
                    LotNo = lane.Item.LotNo,
                    IsActiveBiddingAgent = BidNo(lane, userCode).Contains("I"),
                    ChannelName = lane.Channel,
                });
                Restart(lane);
                SendLot(lane);
            }
            else if (channel == TempChannel)
            {
                foreach (Lane auctioning in lanes.Where(l => l.Main == LiveBidMessageStatus.Auctioning && IsSeller(l, userCode)))
                {
                    Send(who, AuctionInfo(auctioning));
                }
            }
        }

        private void Left(string who, string channel)
        {
            foreach (var channelMembers in members.Where(m => channel == null || m.Key == channel))
            {
                channelMembers.Value.Remove(who);
            }
            if (channel == null)
            {
                loggedIn.Remove(who);
            }
        }

        private void Received(string who, string json)
        {
            var type = Type.GetType(Convert.ToString(JObject.Parse(json)["Type"]));
            if (type == null || !typeof(LiveBidMessage).IsAssignableFrom(type))
            {
                return;
            }
            var message = (LiveBidMessage)JsonConvert.DeserializeObject(json, type);
            if (message is ResponseTokenMessage response)
            {
                // The nick is "<UserCode>||<seconds>"; the token must be one issued to that user.
                if (who.StartsWith(response.UserCode + "||", StringComparison.OrdinalIgnoreCase) && store.IsIssued(response.UserCode, response.UserToken))
                {
                    loggedIn[who] = store.FindUser(response.UserCode).UserCode;
                    Send(who, new LiveBidLoginSuccessMessage());
                }
                else
                {
                    Send(who, new LiveBidLoginFailedMessage { MisMatchUserToken = true });
                }
                return;
            }
            string userCode;
            if (!loggedIn.TryGetValue(who, out userCode))
            {
                return;
            }
            long lotNo = (long)message.GetType().GetProperty("LotNo").GetValue(message);
            // The lot's lane: one the sender has joined that holds the lot, its current lot first.
            Lane lane = lanes.Where(l => members.ContainsKey(l.Channel) && members[l.Channel].Contains(who) && l.Items.Any(i => i.LotNo == lotNo))
                .OrderBy(l => l.Item.LotNo == lotNo ? 0 : 1).FirstOrDefault();
            if (lane == null)
            {
                return;
            }
            bool open = lane.Item.LotNo == lotNo && lane.Main == LiveBidMessageStatus.Auctioning;
            string bidNo = BidNo(lane, userCode);

            if (message is BidMessage bid)
            {
                if (!open || bid.BidPrice < lane.Price + (decimal)lane.BidRate || !bidNo.Contains("I"))
                {
                    Send(lane.Channel, new FailedBiddingMessage
                    {
                        ChannelName = lane.Channel,
                        LotNo = lotNo,
                        AnnounmentFail = !bidNo.Contains("I") ? $"{userCode}: no live-bid number for this event"
                            : open ? $"{userCode}: bid {bid.BidPrice:N0} too late, the price is {lane.Price:N0}"
                            : $"{userCode}: bid too late, lot {lotNo} is closed",
                    });
                    return;
                }
                lane.Price += (decimal)lane.BidRate;
                lane.Winner = userCode;
                Update(lane, ActivityMessageCode.BidderOfferPrice, userCode, lane.Price, bidNo, "", lane.Price, userCode);
            }
            else if (!open)
            {
                return;
            }
            else if (message is ActivateMessage)
            {
                Send(who, new UserStatusMessage { LotNo = lotNo, IsActiveBiddingAgent = bidNo.Contains("I"), ChannelName = lane.Channel });
                Update(lane, ActivityMessageCode.ActivateReceive, userCode, lane.Price, bidNo, "", lane.Price, userCode);
            }
            else if (message is QuoteMessage quote && lane.Winner == null && quote.BuyerPrice > lane.BuyerPrice)
            {
                lane.BuyerPrice = quote.BuyerPrice;
                Update(lane, ActivityMessageCode.QuoteReceive, userCode, quote.BuyerPrice, bidNo, "", quote.BuyerPrice.ToString("N0"), userCode);
            }
            else if (message is ApproveMessage approve && IsSeller(lane, userCode))
            {
                lane.ApprovePrice = approve.ApprovePrice;
                Update(lane, ActivityMessageCode.SellerEditPrice, userCode, approve.ApprovePrice, "", "", approve.ApprovePrice, userCode);
            }
            else if (message is SellerTextMessage sellerText && IsSeller(lane, userCode))
            {
                Announce(lane, sellerText.SellerText);
            }
        }

        private string BidNo(Lane lane, string userCode)
        {
            return store.GetBidNo(lane.Event.AuctionEventID, userCode);
        }

        private bool IsSeller(Lane lane, string userCode)
        {
            Goods goods = store.FindGoods(lane.Item.ItemCode);
            string sellerCode = store.FindUser(userCode).SellerCode;
            return goods != null && !string.IsNullOrEmpty(sellerCode) && goods.SellerCode == sellerCode;
        }

        private void Update(Lane lane, ActivityMessageCode code, params object[] parameters)
        {
            Restart(lane);
            lane.Code = code;
            lane.Parameters = parameters;
            SendLot(lane);
        }

        /// <summary>Any bidder activity gives the lot its full open time again before the count starts.</summary>
        private void Restart(Lane lane)
        {
            if (lane.Main == LiveBidMessageStatus.Auctioning)
            {
                if (lane.Sub >= LiveBidMessageSubStatus.CountOne && lane.Sub <= LiveBidMessageSubStatus.CountThree)
                {
                    lane.Code = ActivityMessageCode.ContinueAuctioning;
                    lane.Parameters = null;
                }
                lane.Sub = LiveBidMessageSubStatus.StartAuctioning;
                Schedule(lane, settings.OpenSeconds, () => Count(lane, LiveBidMessageSubStatus.CountOne, ActivityMessageCode.CountOne));
            }
        }

        private void Schedule(Lane lane, int seconds, Action next)
        {
            lane.Next = next;
            lane.Timer.Change(seconds * 1000, Timeout.Infinite);
        }

        private void EnterLot(Lane lane)
        {
            AuctionItem item = lane.Item;
            lane.Price = (decimal)item.OpeningPrice;
            lane.BuyerPrice = lane.ApprovePrice = 0;
            lane.Winner = null;
            lane.Main = LiveBidMessageStatus.Auctioning;
            Goods goods = store.FindGoods(item.ItemCode);
            Announce(lane, $"Lot {item.LotNo}: {goods.BrandNameEng} {goods.ModelName} {goods.SubModelName}, {goods.ColorName}, "
                + $"{goods.LicensePlateNo}, {goods.StockMiles} km. Opening price {item.OpeningPrice:N0}, bid step {lane.BidRate:N0}.");
            Update(lane, ActivityMessageCode.Start);
            Send(TempChannel, AuctionInfo(lane));
        }

        private void Count(Lane lane, LiveBidMessageSubStatus step, ActivityMessageCode code)
        {
            lane.Sub = step;
            lane.Code = code;
            lane.Parameters = null;
            SendLot(lane);
            if (step == LiveBidMessageSubStatus.CountOne)
            {
                Schedule(lane, settings.CountSeconds, () => Count(lane, LiveBidMessageSubStatus.CountTwo, ActivityMessageCode.CountTwo));
            }
            else if (step == LiveBidMessageSubStatus.CountTwo)
            {
                Schedule(lane, settings.CountSeconds, () => Count(lane, LiveBidMessageSubStatus.CountThree, ActivityMessageCode.CountThree));
            }
            else
            {
                Schedule(lane, settings.CountSeconds, () => Close(lane));
            }
        }

        /// <summary>
        /// Sold to the leading bidder at or above the minimum price (or the price the seller approved);
        /// pending when the best bid is below it; unsold without bids. Then the next lot, round the lane.
        /// </summary>
        private void Close(Lane lane)
        {
            bool sold = lane.Winner != null && (lane.Price >= (decimal)lane.Item.MinimunPrice || lane.ApprovePrice > 0 && lane.Price >= lane.ApprovePrice);
            lane.Main = LiveBidMessageStatus.Auctioned;
            lane.Sub = sold ? LiveBidMessageSubStatus.Sold : lane.Winner != null ? LiveBidMessageSubStatus.Pending : LiveBidMessageSubStatus.Unsold;
            lane.Code = sold ? ActivityMessageCode.Sold : lane.Winner != null ? ActivityMessageCode.Pending : ActivityMessageCode.Unsold;
            lane.Parameters = new object[] { lane.Winner, lane.Price, "", "", lane.Price, lane.Winner };
            SendLot(lane);
            Send(TempChannel, AuctionInfo(lane));
            Schedule(lane, settings.NextLotSeconds, () =>
            {
                lane.Index = (lane.Index + 1) % lane.Items.Count;
                EnterLot(lane);
            });
        }

        private void SendLot(Lane lane)
        {
            object[] parameters = (lane.Parameters ?? new object[0]).Concat(Enumerable.Repeat<object>("", 6)).Take(6).ToArray();
            Send(lane.Channel, new LotDetailMessage
            {
                LotNo = lane.Item.LotNo,
                MinimumPrice = (decimal)lane.Item.MinimunPrice,
                CurrentPrice = lane.Price,
                BuyerPrice = lane.BuyerPrice,
                ApprovePrice = lane.ApprovePrice,
                WinnerCode = lane.Winner,
                ConductorCode = nick,
                MainStatus = ((int)lane.Main).ToString(),
                SubStatus = ((int)lane.Sub).ToString(),
                BidRate = lane.BidRate,
                MessageCode = lane.Code,
                MessageParameter = parameters,
                IsLiveBidItem = lane.Item.IsLiveBidItem,
            });
        }

        private AuctionInfoMessage AuctionInfo(Lane lane)
        {
            return new AuctionInfoMessage
            {
                AuctionItemID = lane.Item.AuctionItemID,
                // The seller's banner shows the item until its status is Closing or Sold.
                MainStatus = lane.Main == LiveBidMessageStatus.Auctioning ? ((int)lane.Main).ToString()
                    : ((int)(lane.Sub == LiveBidMessageSubStatus.Sold ? AuctionItemStatus.Sold : AuctionItemStatus.Closing)).ToString(),
                SubStatus = ((int)lane.Sub).ToString(),
            };
        }

        /// <summary>
        /// An announcement travels as Base64 of UTF-16 text, in fragments "body~index~lastIndex~key" that
        /// keep each line under 512 bytes.
        /// </summary>
        private void Announce(Lane lane, string text)
        {
            text = text.Replace("~", "-");
            string groupKey = lane.Channel.Substring(1) + "-" + (++announcementKey);
            int count = (text.Length + 39) / 40;
            for (int i = 0; i < count; i++)
            {
                string fragment = text.Substring(i * 40, Math.Min(40, text.Length - i * 40)) + "~" + i + "~" + (count - 1) + "~" + groupKey;
                Send(lane.Channel, new AnnounceMessage
                {
                    SenderName = nick,
                    LotNo = lane.Item.LotNo,
                    Announment = Convert.ToBase64String(Encoding.Unicode.GetBytes(fragment)),
                });
            }
        }
    }
}
