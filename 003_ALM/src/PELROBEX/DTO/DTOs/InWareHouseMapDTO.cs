/*
 * Holds one warehouse's location record, with codes, names, optional province and district IDs and
 * map coordinates, as settable properties with no behaviour.
 */
namespace PELROBEX.DTO.DTOs
{
    public class InWareHouseMapDTO
    {
        public string CompanyCode { get; set; }
        public string WareHouseCode { get; set; }
        public string WareHouseName { get; set; }
        public int? ProvinceID { get; set; }
        public string ProvinceName { get; set; }
        public int? DistrictID { get; set; }
        public string DistrictName { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
