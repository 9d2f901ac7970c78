namespace ALM.DTO.DTOs
{
    /// <summary>
    /// One product type that a registering user picks.
    /// </summary>
    public class ProductType
    {
    }
}
