/*
 * Carries one auction lane's data for display and derives a 12-hour label from AuctionTime, read
 * as "hours:minutes". When Settings.CurrentUserTimeFormat is "FD" or the time is empty, the raw
 * AuctionTime is returned unchanged. The three colors are plain stored values set by whoever
 * builds the lane.
 */
using Newtonsoft.Json;
using PRINETOR.Xamarin.Helpers;
using System;
using System.Linq;
using Xamarin.Forms;
using TypeConverter = PRINETOR.Core.TypeConverter;

namespace PELROBEX.DTO.DTOs
{
    public class AuctionLane
    {
        public int auctionEventLaneID { get; set; }
        public int AuctionCatalogID { get; set; }
        public string LocationName { get; set; }
        public ImageSource CarImageSource { get; set; }
        public string AuctionTime { get; set; }
        public string Lane { get; set; }
        public bool CanViewOnWebPortal { get; set; }
        public string CompanyCode { get; set; }

        /// <summary>
        /// Computed from AuctionTime on every read and excluded from JSON, so it never round-trips
        /// through the payload.
        /// </summary>
        [JsonIgnore]
        public string AuctionEventLaneTimeFormat
        {
            get
            {
                if (Settings.CurrentUserTimeFormat != "FD" && !string.IsNullOrEmpty(AuctionTime))
                {
                    var timeVals = AuctionTime.Split(':');
                    // Only a two-part value converts; a string like "10:30:00" or "1030" is
                    // returned as stored.
                    if (timeVals != null && timeVals.Count() == 2)
                    {
                        int hrs = TypeConverter.ToInteger(timeVals[0], 0) % 12;
                        // Integer division happens before the double assignment, so "13:05" gives
                        // hrs 1 and isPM 1, producing "01:05 P.M.", while "00:30" gives hrs 0,
                        // shown as "12:30 A.M.".
                        double isPM = TypeConverter.ToInteger(timeVals[0], 0) / 12;
                        var timeSlot = "A.M.";
                        if (Math.Floor(isPM) == 1) { timeSlot = "P.M."; }
                        return ((hrs == 0 ? 12.ToString() : hrs.ToString().PadLeft(2, '0')) + ":" + timeVals[1] + " " + timeSlot);
                    }
                }
                return AuctionTime;
            }
        }

        //Colors
        private Color laneNameColor;
        public Color LaneNameColor
        {
            get
            {
                return laneNameColor;
            }
            set
            {
                laneNameColor = value;
            }
        }

        private Color laneColor;
        public Color LaneColor
        {
            get
            {
                return laneColor;
            }
            set
            {
                laneColor = value;
            }
        }

        private Color timeColor;
        public Color TimeColor
        {
            get
            {
                return timeColor;
            }
            set
            {
                timeColor = value;
            }
        }
    }
}
