// Stand-in for Plugin.FilePicker (not served): the file-picker service type the app registers its
// Android implementation under. Nothing in the app picks files yet, so it has no members.
namespace Plugin.FilePicker.Services
{
    public interface IFilePickerService { }
}
