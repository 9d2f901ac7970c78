using Prism.Unity;
using XLabs.Forms;
using XLabs.Ioc;
using XLabs.Platform.Mvvm;
using XLabs.Platform.Services;
using XLabs.Platform.Services.Email;
using XLabs.Platform.Services.Geolocation;
using XLabs.Platform.Services.IO;
using XLabs.Platform.Services.Media;
using Xamarin.Forms;
using XLabs;

namespace PELROBEX.Droid.Helpers
{
    /// <summary>
    /// Android host for the XLabs Forms app; it forwards the Android lifecycle to the shared app
    /// hooks and registers device services.
    /// </summary>
    public class XFormsAppDroid : XFormsApp<XFormsApplicationDroid>
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="XFormsAppDroid"/> class.
        /// </summary>
        public XFormsAppDroid()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XFormsAppDroid"/> class.
        /// </summary>
        /// <param name="app">The App instance.</param>
        public XFormsAppDroid(XFormsApplicationDroid app) : base(app)
        {
        }
        #endregion

        /// <summary>
        /// Exposes the protected back-press hook so platform code outside this class can raise it.
        /// </summary>
        public void RaiseBackPress()
        {
            this.OnBackPress();
        }

        /// <summary>
        /// Called when the app is initialized
        /// </summary>
        /// <param name="app">The app instance</param>
        /// <param name="initServices">Whether the device services are registered.</param>
        protected override void OnInit(XFormsApplicationDroid app, bool initServices = true)
        {
            // Each lifecycle event maps to one app hook: Start to startup, Stop to closing, Pause
            // to suspended, Resume to resumed.
            this.AppContext.Start += (o, e) => this.OnStartup();

            this.AppContext.Stop += (o, e) => this.OnClosing();

            this.AppContext.Pause += (o, e) => this.OnSuspended();

            this.AppContext.Resume += (o, e) => this.OnResumed();

            // App data goes under the external storage root, not the app-private directory.
            this.AppDataDirectory = Android.OS.Environment.ExternalStorageDirectory.AbsolutePath;

            // Services are registered only when initServices is true, so a caller passing false
            // must provide these itself.
            if (initServices == true)
            {
                DependencyService.Register<TextToSpeechService>();
                DependencyService.Register<Geolocator>();
                DependencyService.Register<MediaPicker>();
                DependencyService.Register<SoundService>();
                DependencyService.Register<EmailService>();
                DependencyService.Register<FileManager>();
                DependencyService.Register<XLabs.Platform.Device.AndroidDevice>();
            }

            // Base initialisation runs after the handlers and registrations above.
            base.OnInit(app, true);
        }

    }
}
