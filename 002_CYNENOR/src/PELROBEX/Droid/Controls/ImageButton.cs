namespace PELROBEX
{
    /// <summary>The app's image button, drawn by ImageButtonRenderer.</summary>
    public class ImageButton : XLabs.Forms.Controls.ImageButton
    {
    }
}
