using Plugin.FilePicker.Services;

namespace PELROBEX.Droid.Services
{
    /// <summary>The Android file picker the app registers; nothing in the app picks files yet.</summary>
    public class FilePickerService : IFilePickerService
    {
    }
}
