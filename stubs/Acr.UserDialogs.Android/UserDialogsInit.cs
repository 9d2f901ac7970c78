// Stand-in for Acr.UserDialogs' Android part (not served): UserDialogs.Init, which gives the dialogs
// the activity they show over.
using Android.App;

namespace Acr.UserDialogs
{
    public static class UserDialogsAndroid
    {
        /// <summary>The activity the dialogs show over.</summary>
        public static Activity TopActivity { get; private set; }

        extension(UserDialogs)
        {
            public static void Init(Activity activity) => TopActivity = activity;
        }
    }
}
