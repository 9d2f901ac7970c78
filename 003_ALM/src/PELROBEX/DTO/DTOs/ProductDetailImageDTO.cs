using Xamarin.Forms;

namespace PELROBEX.DTO.DTOs
{
    /// <summary>
    /// One picture of a lot in the product detail gallery.
    /// </summary>
    public class ProductDetailImageDTO
    {
        public ImageSource ProductImage { get; set; }
    }
}
