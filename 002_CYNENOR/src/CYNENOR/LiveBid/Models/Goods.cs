/*
 * Data contract of an item's goods as the goods service returns them: brand, model, colour, gear,
 * engine size, licence, category, mileage, thumbnail and grades. It holds no logic; each member is
 * a serialized property.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using CYNENOR.LiveBid.Core.Model;

namespace CYNENOR.LiveBid.Models
{
    /// <summary>
    /// The goods of an auction item (IGoodsService.GetGoods), as GoodsVM.SetGoods copies them.
    /// </summary>
    [DataContract]
    public class Goods
    {
        /// <summary>
        /// No DataMember here sets Name, Order or IsRequired, so DataContractSerializer writes each
        /// under its property name in alphabetical order and leaves any missing one at its default.
        /// </summary>
        [DataMember]
        public string ItemCode { get; set; }
        [DataMember]
        public string CompanyCode { get; set; }
        [DataMember]
        public string SellerCode { get; set; }
        [DataMember]
        public string BrandCode { get; set; }
        [DataMember]
        public string BrandNameEng { get; set; }
        /// <summary>
        /// Brand name in Thai, beside the English name above.
        /// </summary>
        [DataMember]
        public string BrandNameThai { get; set; }
        [DataMember]
        public string ModelCode { get; set; }
        [DataMember]
        public string ModelName { get; set; }
        [DataMember]
        public string SubModelCode { get; set; }
        [DataMember]
        public string SubModelName { get; set; }
        [DataMember]
        public string ColorCode { get; set; }
        [DataMember]
        public string ColorName { get; set; }
        [DataMember]
        public string GearCode { get; set; }
        [DataMember]
        public string GearType { get; set; }
        [DataMember]
        public string GearName { get; set; }
        /// <summary>
        /// A numeric id, unlike the other codes, which are strings.
        /// </summary>
        [DataMember]
        public long CcID { get; set; }
        [DataMember]
        public string CcName { get; set; }
        /// <summary>
        /// Held as text, so the years are not parsed as numbers.
        /// </summary>
        [DataMember]
        public string LicenseYears { get; set; }
        [DataMember]
        public string LicensePlateNo { get; set; }
        [DataMember]
        public long ProvinceId { get; set; }
        [DataMember]
        public string ProductCategoryCode { get; set; }
        [DataMember]
        public string ProductCategoryName { get; set; }
        [DataMember]
        public string ProductSubCategoryCode { get; set; }
        [DataMember]
        public string ProductSubCategoryName { get; set; }
        /// <summary>
        /// Mileage is also text, as sent.
        /// </summary>
        [DataMember]
        public string StockMiles { get; set; }
        [DataMember]
        public string ThumbnailImage { get; set; }
        /// <summary>
        /// Null when the reply has no grades, since the member is not required.
        /// </summary>
        [DataMember]
        public List<GradeData> Grades { get; set; }
    }
}
