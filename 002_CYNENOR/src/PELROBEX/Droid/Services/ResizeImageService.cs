using PRINETOR.Xamarin.Services;

namespace PELROBEX.Droid.Services
{
    /// <summary>
    /// Hands back the image as it is: the stand-in Android has no image codec to scale it with.
    /// </summary>
    public class ResizeImageService : IResizeImageService
    {
        public byte[] ResizeImage(byte[] imageByte) => imageByte;
    }
}
