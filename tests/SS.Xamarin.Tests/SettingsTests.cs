/*
 * Checks that the static Settings properties for culture, layout and error log start at their
 * defaults, keep values written to them, and return to those defaults once set to null. A static
 * constructor points the configuration folder at a fresh temporary directory before the test runs,
 * so earlier runs leave nothing behind.
 */
using System;
using System.IO;
using PRINETOR.Xamarin.Helpers;
using Xunit;

namespace SS.Xamarin.Tests
{
    public class SettingsTests
    {
        static SettingsTests()
        {
            // The settings store lives under the user's application-data folder: keep it per run.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "ss-xamarin-tests-" + Guid.NewGuid().ToString("N")));
        }

        [Fact]
        public void KeepsCultureLayoutAndErrorLogAndFallsBackToDefaults()
        {
            // These first checks hold only on an empty store, which is why the folder name carries
            // a new Guid on each run.
            Assert.Equal("th-TH", Settings.CurrentUserCulture);
            Assert.Equal(Settings.GridLayout, Settings.CurrentUserLayout);
            Assert.Equal(string.Empty, Settings.CurrentErrorLog);

            Settings.CurrentUserCulture = "en-US";
            Settings.CurrentUserLayout = Settings.ListLayout;
            Settings.CurrentErrorLog = "NullReferenceException at LaneDetailPage";
            Assert.Equal("en-US", Settings.CurrentUserCulture);
            Assert.Equal(Settings.ListLayout, Settings.CurrentUserLayout);
            Assert.Equal("NullReferenceException at LaneDetailPage", Settings.CurrentErrorLog);

            Settings.CurrentUserCulture = null;
            Settings.CurrentUserLayout = null;
            Settings.CurrentErrorLog = null;
            Assert.Equal("th-TH", Settings.CurrentUserCulture);
            Assert.Equal(Settings.GridLayout, Settings.CurrentUserLayout);
            Assert.Equal(string.Empty, Settings.CurrentErrorLog);
        }
    }
}
