/*
 * A plain property bag for search requests, with no logic. It holds the filter codes, the language
 * and user, and the paging numbers PageNum and PageSize, which are used as set without checks.
 * CcID and AuctionEventDate are strings here, unlike the int? and DateTime? types in
 * ProductDetailDTO.
 */
namespace PELROBEX.DTO.DTOs
{
    public class SearchCriteriaDTO
    {
        public string CompanyCode { get; set; }
        public string ProductCategoryCode { get; set; }
        public string BrandCode { get; set; }
        public string ModelCode { get; set; }
        public string SubModelCode { get; set; }
        public string GearCode { get; set; }
        public string CcID { get; set; }
        public int Year { get; set; }
        public string StatusGroupCode { get; set; }
        public string LangCode { get; set; }
        public string UserCode { get; set; }
        public string AuctionEventDate { get; set; }
        public int PageNum { get; set; }
        public int PageSize { get; set; }
        public string Status { get; set; }

        public double ScrollY { get; set; }
        public bool IsBack { get; set; }
    }
}
