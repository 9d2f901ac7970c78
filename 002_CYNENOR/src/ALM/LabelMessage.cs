using System.Resources;

namespace ALM
{
    /// <summary>
    /// The app's labels and messages (LabelMessage.resx, resource "ALM.LabelMessage").
    /// </summary>
    public class LabelMessage
    {
        public static ResourceManager ResourceManager { get; } = new ResourceManager("ALM.LabelMessage", typeof(LabelMessage).Assembly);
    }
}
