using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Core.Models
{
    /// <summary>
    /// The live-bid settings that IConfigurationService.FindConfiguration hands out. Times are in
    /// milliseconds; UnSupportAndroidArchitecture lists CPU architectures separated by '|'.
    /// </summary>
    [DataContract]
    public class LiveBidConfigurationCache
    {
        public enum VideoQuality
        {
            LOW
        }

        [DataMember]
        public string IrcServerAddress { get; set; }
        [DataMember]
        public int IrcServerPort { get; set; }
        [DataMember]
        public int TimeoutLimit { get; set; }
        [DataMember]
        public int ActivateTimeDelay { get; set; }
        [DataMember]
        public bool IsCheckUserAlreadyInIRC { get; set; }
        [DataMember]
        public string UnSupportAndroidArchitecture { get; set; }
        [DataMember]
        public string LiveBidUrl { get; set; }
        [DataMember]
        public string WebRTCPlayerURL { get; set; }
        /// <summary>
        /// Stream address pattern: {0} is the lane code, {1} the quality.
        /// </summary>
        [DataMember]
        public string VideoStreamingUrlMobile { get; set; }

        public string GetVideoStreamingUrlMobile(string auctionEventLaneCode, VideoQuality quality)
        {
            return string.Format(VideoStreamingUrlMobile, auctionEventLaneCode, quality);
        }
    }
}
