using System.Runtime.Serialization;

namespace CYNENOR.LiveBid.Contract.Models
{
    /// <summary>
    /// One image of an item's goods (IGoodsService.FindGoodsImage); its address is
    /// PathParameter + FilePath + FileName.
    /// </summary>
    [DataContract]
    public class GoodsImage
    {
        [DataMember]
        public string CompanyCode { get; set; }
        [DataMember]
        public string ItemCode { get; set; }
        [DataMember]
        public int ImageSeq { get; set; }
        [DataMember]
        public string FilePath { get; set; }
        [DataMember]
        public string FileName { get; set; }
        [DataMember]
        public string PathParameter { get; set; }
        [DataMember]
        public string TypeFlag { get; set; }
    }
}
