// Stand-in for XLabs' platform services and Android renderer bases (not served). The device services
// are the types the app registers; the renderers are the Android bases its renderers derive from.
using System;
using Android.Content;
using Xamarin.Forms.Platform.Android;

namespace XLabs.Platform.Device
{
    public interface IDisplay { }
    public interface IDevice
    {
        IDisplay Display { get; }
        string Id { get; }
    }

    public class AndroidDevice : IDevice
    {
        public static IDevice CurrentDevice { get; } = new AndroidDevice();
        public IDisplay Display { get; } = new AndroidDisplay();
        /// <summary>A stable id for this machine.</summary>
        public string Id => System.Environment.MachineName;
        sealed class AndroidDisplay : IDisplay { }
    }
}

namespace XLabs.Forms.Services
{
    public interface IFontManager { }
    public class FontManager : IFontManager
    {
        public FontManager(XLabs.Platform.Device.IDisplay display) { }
    }
}

namespace XLabs.Platform.Services
{
    public interface ITextToSpeechService { }
    public class TextToSpeechService : ITextToSpeechService { }
    public interface ISecureStorage { }
    public class KeyVaultStorage : ISecureStorage
    {
        /// <summary>
        /// The password is ignored and this class stores nothing. XLabs' KeyVaultStorage keeps
        /// values in a password-protected key store.
        /// </summary>
        public KeyVaultStorage(char[] password) { }
    }
    public class SoundService { }
}

namespace XLabs.Platform.Services.Email
{
    public interface IEmailService { }
    public class EmailService : IEmailService { }
}

namespace XLabs.Platform.Services.Media
{
    public interface IMediaPicker { }
    public class MediaPicker : IMediaPicker { }
}

namespace XLabs.Platform.Services.Geolocation
{
    public class Geolocator { }
}

namespace XLabs.Platform.Services.IO
{
    public class FileManager { }
}

namespace XLabs.Forms
{
    /// <summary>An activity that raises its lifecycle as events.</summary>
    public class XFormsApplicationDroid : FormsAppCompatActivity
    {
        public event EventHandler Start, Stop, Pause, Resume;
        protected override void OnStart() { base.OnStart(); Start?.Invoke(this, EventArgs.Empty); }
        protected override void OnStop() { base.OnStop(); Stop?.Invoke(this, EventArgs.Empty); }
        protected override void OnPause() { base.OnPause(); Pause?.Invoke(this, EventArgs.Empty); }
        protected override void OnResume() { base.OnResume(); Resume?.Invoke(this, EventArgs.Empty); }
    }
}

namespace XLabs.Platform.Mvvm
{
    /// <summary>The app's side of a platform application: its lifecycle hooks and data folder.</summary>
    public class XFormsApp<T> where T : class
    {
        public XFormsApp() { }
        public XFormsApp(T app) { Init(app); }

        public T AppContext { get; private set; }
        public string AppDataDirectory { get; set; }
        public event EventHandler Startup, Closing, Suspended, Resumed, BackPress;

        public void Init(T app, bool initServices = true) => OnInit(app, initServices);
        protected virtual void OnInit(T app, bool initServices = true) => AppContext = app;

        protected void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected void OnClosing() => Closing?.Invoke(this, EventArgs.Empty);
        protected void OnSuspended() => Suspended?.Invoke(this, EventArgs.Empty);
        protected void OnResumed() => Resumed?.Invoke(this, EventArgs.Empty);
        protected void OnBackPress() => BackPress?.Invoke(this, EventArgs.Empty);
    }
}

namespace XLabs.Forms.Controls
{
    public class ExtendedButtonRenderer : ButtonRenderer { }
    public class ExtendedEntryRenderer : EntryRenderer { }
    public class ExtendedLabelRenderer : LabelRenderer { }

    public class ImageButtonRenderer : ButtonRenderer
    {
        public ImageButtonRenderer(Context context) : base(context) { }
    }

    public class CheckBoxRenderer : ViewRenderer<CheckBox, Android.Widget.CheckBox>
    {
        public CheckBoxRenderer() { }

        protected override void OnElementChanged(ElementChangedEventArgs<CheckBox> e)
        {
            base.OnElementChanged(e);
            // Only creates an empty native check box. No state is carried between it and the Forms
            // CheckBox, whereas XLabs' renderer keeps the two in step.
            if (e.NewElement != null && Control == null) SetNativeControl(new Android.Widget.CheckBox(Context));
        }
    }
}
