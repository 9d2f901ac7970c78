/*
 * Checks two parts of the IRC client's message handling. A message serialized to JSON carries a
 * "Type" field, and that field alone picks the class the JSON is read back into. MessageHelper
 * turns an activity code and its parameters into display text, and falls back to a fixed text.
 */
using System;
using System.Globalization;
using CYNENOR.LiveBid.IrcClient;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xunit;

namespace CYNENOR.LiveBid.IrcClient.Tests
{
    public class MessageTests
    {
        [Fact]
        public void MessageTravelsAsJsonAndComesBackThroughItsTypeField()
        {
            var json = JsonConvert.SerializeObject(new BidMessage { LotNo = 7, BidPrice = 125000 });

            // The JSON itself does not say which message class it holds, so the type named in its
            // "Type" field chooses the class to deserialize into.
            var type = Type.GetType((string)JObject.Parse(json)["Type"]);
            var message = JsonConvert.DeserializeObject(json, type);

            var bid = Assert.IsType<BidMessage>(message);
            Assert.Equal(7, bid.LotNo);
            Assert.Equal(125000, bid.BidPrice);
        }

        [Fact]
        public void GetMessageFormatsTheCodesTextWithItsParameters()
        {
            // Fixes the culture so that 1500 is formatted with a comma group separator, as
            // "1,500", in the expected text.
            CultureInfo.CurrentCulture = new CultureInfo("en-US");

            Assert.Equal("B01 บิด 1,500 บาท ด้วยรหัส I0001",
                MessageHelper.GetMessage(ActivityMessageCode.BidderOfferPrice, new object[] { "B01", 1500, "I0001" }));
            Assert.Equal("ดำเนินการต่อ", MessageHelper.GetMessage(ActivityMessageCode.ContinueAuctioning, new object[0]));
            Assert.Equal("UnknowMessage", MessageHelper.GetMessage(ActivityMessageCode.Sold, null));
        }
    }
}
