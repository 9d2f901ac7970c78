/*
 * Declares one call that takes image bytes and returns resized image bytes.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface IResizeImageService
    {
        byte[] ResizeImage(byte[] imageByte);
    }
}
