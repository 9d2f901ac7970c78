/*
 * Keeps the user's preferences in the Plugin.Settings store as typed static properties, each
 * backed by one string key. Getters return the stored value, or a built-in default when the key is
 * absent. String setters replace null with that same default, so null is never written, while the
 * bool settings store the value as given. GetUniqueID creates and saves a GUID on first read,
 * giving an identifier that later reads return unchanged.
 */
using System;
using Plugin.Settings;
using Plugin.Settings.Abstractions;
using PRINETOR.Xamarin.Helpers;

namespace PRINETOR.Xamarin.Helpers
{
    public static class Settings
    {
        /// <summary>
        /// These are the storage keys. Renaming one makes values saved under the old key
        /// unreadable, and the getter falls back to its default.
        /// </summary>
        private const string UniqueID = "UniqueID";
        private const string UserCulture = "UserCulture";
        private const string UserLanguage = "UserLanguage";
        private const string UserLayout = "UserLayout";
        private const string UserConfirmAuction = "UserConfirmAuction";
        private const string UserNotify = "UserNotify";
        private const string UserYearFormat = "UserYearFormat";
        private const string UserTimeFormat = "UserTimeFormat";
        private const string ErrorLog = "ErrorLog";
        private const string SubScripting = "SubScripting";

        /// <summary>
        /// Public values meant for CurrentUserLayout, whose default is GridLayout.
        /// </summary>
        public const string GridLayout = "Grid";
        public const string ListLayout = "List";


        /// <summary>
        /// Defaults returned when a key is missing and written when a string setter receives null.
        /// </summary>
        private static string UserCultureDefault = "th-TH";
        private static string UserLanguageDefault = "TH";
        private static string UserLayoutDefault = GridLayout;
        private static bool UserConfirmAuctionDefault = true;
        private static bool UserNotifyDefault = true;
        private static string UserYearFormatDefault = "BE";
        private static string UserTimeFormatDefault = "FD";
        private static string DefaultSubScripting = string.Empty;

        /// <summary>
        /// Fetched from CrossSettings on every access, so no instance is held here.
        /// </summary>
        private static ISettings AppSettings
        {
            get
            {
                return CrossSettings.Current;
            }
        }


        public static string GetUniqueID
        {
            get
            {
                // An absent key and a stored empty string both count as unset, and each gets a
                // freshly generated GUID saved.
                if(string.Empty == AppSettings.GetValueOrDefault(UniqueID, string.Empty))
                {
                    AppSettings.AddOrUpdateValue(UniqueID, Guid.NewGuid().ToString());
                }
                // Normally returns the GUID just saved; the GUID in the default argument is used
                // only if nothing was stored.
                return AppSettings.GetValueOrDefault<string>(UniqueID, Guid.NewGuid().ToString());
            }
            // Assigning an empty string makes the next read generate and save a new GUID.
            set
            {
                AppSettings.AddOrUpdateValue(UniqueID, value);
            }
        }

        /// <summary>
        /// Language and culture default separately, to TH and th-TH, and are not kept in step with
        /// each other here.
        /// </summary>
        public static string CurrentUserLanguage
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserLanguage, UserLanguageDefault);
            }
            set
            {
                // Only null is replaced; an empty string is saved and later returned as empty.
                if (value == null)
                {
                    value = UserLanguageDefault;
                }
                AppSettings.AddOrUpdateValue(UserLanguage, value);
            }
        }

        public static string CurrentUserCulture
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserCulture, UserCultureDefault);
            }
            set
            {
                if (value == null)
                {
                    value = UserCultureDefault;
                }
                AppSettings.AddOrUpdateValue(UserCulture, value);
            }
        }

        public static string CurrentUserLayout
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserLayout, UserLayoutDefault);
            }
            set
            {
                if (value == null)
                {
                    value = UserLayoutDefault;
                }
                AppSettings.AddOrUpdateValue(UserLayout, value);
            }
        }

        /// <summary>
        /// Bool settings take the value as given and default to true when never set.
        /// </summary>
        public static bool CurrentUserConfirmAuction
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserConfirmAuction, UserConfirmAuctionDefault);
            }
            set
            {
                AppSettings.AddOrUpdateValue(UserConfirmAuction, value);
            }
        }

        public static bool CurrentUserNotify
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserNotify, UserNotifyDefault);
            }
            set
            {
                AppSettings.AddOrUpdateValue(UserNotify, value);
            }
        }

        public static string CurrentUserYearFormat
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserYearFormat, UserYearFormatDefault);
            }
            set
            {
                if (value == null)
                {
                    value = UserYearFormatDefault;
                }
                AppSettings.AddOrUpdateValue(UserYearFormat, value);
            }
        }

        public static string CurrentUserTimeFormat
        {
            get
            {
                return AppSettings.GetValueOrDefault(UserTimeFormat, UserTimeFormatDefault);
            }
            set
            {
                if (value == null)
                {
                    value = UserTimeFormatDefault;
                }
                AppSettings.AddOrUpdateValue(UserTimeFormat, value);
            }
        }

        /// <summary>
        /// Empty by default; assigning null stores an empty string, which clears the log.
        /// </summary>
        public static string CurrentErrorLog
        {
            get
            {
                return AppSettings.GetValueOrDefault(ErrorLog, string.Empty);
            }
            set
            {
                if (value == null)
                {
                    value = string.Empty;
                }
                AppSettings.AddOrUpdateValue(ErrorLog, value);
            }
        }

        /// <summary>
        /// DefaultSubScripting is empty, so assigning null clears this setting too.
        /// </summary>
        public static string CurrentSubScripting
        {
            get
            {
                return AppSettings.GetValueOrDefault(SubScripting, DefaultSubScripting);
            }
            set
            {
                if (value == null)
                {
                    value = DefaultSubScripting;
                }
                AppSettings.AddOrUpdateValue(SubScripting, value);
            }
        }
    }
}
