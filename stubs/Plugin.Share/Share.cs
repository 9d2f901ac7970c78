// Stand-in for Plugin.Share on Android (not served): the share service the app registers. Nothing
// in the app shares yet, so it has no members.
namespace Plugin.Share.Abstractions
{
    public interface IShare { }
}

namespace Plugin.Share
{
    public class ShareImplementation : Plugin.Share.Abstractions.IShare { }
}
