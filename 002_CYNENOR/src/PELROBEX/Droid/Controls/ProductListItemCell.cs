using PELROBEX.DTO.DTOs;
using Xamarin.Forms;

namespace PELROBEX.Controls
{
    /// <summary>A product row of a list, drawn by ProductListItemRenderer from its Product.</summary>
    public class ProductListItemCell : View
    {
        public static readonly BindableProperty ProductProperty = BindableProperty.Create(nameof(Product), typeof(ProductDTO), typeof(ProductListItemCell));
        public static readonly BindableProperty IsSellerViewProperty = BindableProperty.Create(nameof(IsSellerView), typeof(bool), typeof(ProductListItemCell), false);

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
