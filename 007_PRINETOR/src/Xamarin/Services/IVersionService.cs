/*
 * Exposes platform version checks as boolean properties, plus a numeric version and a build
 * string, so shared code can branch by OS release.
 */
namespace PRINETOR.Xamarin.Services
{
    public interface IVersionService
    {
        bool IsOverLolipop { get; }
        bool IsOver7iOS { get; }
        bool IsLolipop { get; }
        bool IsLolipopMr1 { get; }
        bool IsMashmallow { get; }
        bool IsKitkat { get; }
        int GetVersionNumber { get;  }
        string GetBuildNumber { get; }
    }
}
