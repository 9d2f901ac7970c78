/*
 * A Xamarin.Forms view with no content of its own. It carries the product to show and a
 * seller-view flag as bindable properties, for a platform renderer to read.
 */
using PELROBEX.DTO.DTOs;
using Xamarin.Forms;

namespace PELROBEX.Controls
{
    /// <summary>A product tile, drawn by ProductThumbnailRenderer from its Product.</summary>
    public class ProductThumbnail : View
    {
        /// <summary>
        /// No default is given, so Product stays null until it is set or bound, and a reader must
        /// handle a tile without a product.
        /// </summary>
        public static readonly BindableProperty ProductProperty = BindableProperty.Create(nameof(Product), typeof(ProductDTO), typeof(ProductThumbnail));
        public static readonly BindableProperty IsSellerViewProperty = BindableProperty.Create(nameof(IsSellerView), typeof(bool), typeof(ProductThumbnail), false);

        public ProductDTO Product
        {
            get { return (ProductDTO)GetValue(ProductProperty); }
            set { SetValue(ProductProperty, value); }
        }

        public bool IsSellerView
        {
            get { return (bool)GetValue(IsSellerViewProperty); }
            set { SetValue(IsSellerViewProperty, value); }
        }
    }
}
