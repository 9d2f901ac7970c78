namespace PELROBEX.DTO.DTOs
{
    /// <summary>
    /// An image record of a lot, as the product detail receives it in Images.
    /// </summary>
    public class InImageOptimalDTO
    {
    }
}
