namespace PELROBEX.Controls
{
    /// <summary>A product row of a list, drawn by ProductListItemRenderer from its Product.</summary>
    public class ProductListItemCell : ProductThumbnail
    {
    }
}
