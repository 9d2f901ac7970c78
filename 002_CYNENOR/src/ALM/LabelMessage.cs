namespace ALM
{
    /// <summary>
    /// The app's labels and messages (LabelMessage.resx, resource "ALM.LabelMessage", read through
    /// TranslationUtils).
    /// </summary>
    public class LabelMessage
    {
    }
}
