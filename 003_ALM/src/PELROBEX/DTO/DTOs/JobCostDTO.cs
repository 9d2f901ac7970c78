namespace PELROBEX.DTO.DTOs
{
    /// <summary>
    /// One cost line of a lot's price; OverallPrice adds up their net amounts.
    /// </summary>
    public class JobCostDTO
    {
        public decimal NetAmount { get; set; }
    }
}
