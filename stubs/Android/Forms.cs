// Stand-in for Xamarin.Forms.Platform.Android: Forms.Init gives Xamarin.Forms its platform services,
// FormsAppCompatActivity loads the Application and keeps its visible page on screen (renderers made
// through the ExportRenderer registrations, Appearing/Disappearing, alerts), and the renderer bases.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using Android.App;
using Android.Content;
using Android.OS;
using Xamarin.Forms.Internals;
using AView = Android.Views.View;
using AColor = Android.Graphics.Color;

namespace Xamarin.Forms.Platform.Android
{
    public enum AndroidTitleBarVisibility { Default = 0, Never = 1 }

    internal sealed class AndroidPlatformServices : IPlatformServices
    {
        static readonly HttpClient http = new HttpClient();
        readonly Context context;
        public AndroidPlatformServices(Context context) { this.context = context; }

        public bool IsInvokeRequired => Thread.CurrentThread != Looper.MainLooper.Thread;
        /// <summary>
        /// Always Light in this stub, whereas Xamarin.Forms on Android reads the night-mode bits of
        /// the current configuration to report Dark or Light.
        /// </summary>
        public OSAppTheme RequestedTheme => OSAppTheme.Light;
        public string RuntimePlatform => Device.Android;

        public void BeginInvokeOnMainThread(Action action) => new Handler(Looper.MainLooper).Post(action);
        public Ticker CreateTicker() => new LooperTicker();
        public Assembly[] GetAssemblies() => AppDomain.CurrentDomain.GetAssemblies();

        public string GetHash(string input)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
                return string.Concat(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input)).Select(b => b.ToString("x2")));
        }
        public string GetMD5Hash(string input) => GetHash(input);
        public Color GetNamedColor(string name) => Color.Default;

        public double GetNamedSize(NamedSize size, Type targetElementType, bool useOldSizes)
        {
            switch (size)
            {
                case NamedSize.Micro: return 10;
                case NamedSize.Small: return 14;
                case NamedSize.Medium: return 17;
                case NamedSize.Large: return 22;
                case NamedSize.Title: return 24;
                case NamedSize.Subtitle: return 16;
                case NamedSize.Caption: return 12;
                case NamedSize.Header: return 96;
                default: return 14;
            }
        }

        /// <summary>
        /// Every view gets its constraints capped at 100 by 40 in this stub, whereas Xamarin.Forms
        /// measures the view's native renderer to get its size.
        /// </summary>
        public SizeRequest GetNativeSize(VisualElement view, double widthConstraint, double heightConstraint) =>
            new SizeRequest(new Size(Math.Min(widthConstraint, 100), Math.Min(heightConstraint, 40)));

        public Task<Stream> GetStreamAsync(Uri uri, CancellationToken cancellationToken) => http.GetStreamAsync(uri, cancellationToken);
        /// <summary>The app's own files folder, as Android gives each app one (Xamarin.Forms keeps its image cache there).</summary>
        public IIsolatedStorageFile GetUserStoreForApplication() =>
            new AppFiles(Path.Combine(Path.GetTempPath(), context.PackageName ?? "app", "files"));

        /// <summary>
        /// Files live under the process temp folder, in a folder named after the package, whereas
        /// Xamarin.Forms on Android wraps .NET isolated storage for the application.
        /// </summary>
        sealed class AppFiles : IIsolatedStorageFile
        {
            readonly string root;
            public AppFiles(string root) { this.root = root; Directory.CreateDirectory(root); }
            string Full(string path) => Path.Combine(root, path);
            public Task CreateDirectoryAsync(string path) => Task.FromResult(Directory.CreateDirectory(Full(path)));
            public Task<bool> GetDirectoryExistsAsync(string path) => Task.FromResult(Directory.Exists(Full(path)));
            public Task<bool> GetFileExistsAsync(string path) => Task.FromResult(File.Exists(Full(path)));
            public Task<DateTimeOffset> GetLastWriteTimeAsync(string path) => Task.FromResult(new DateTimeOffset(File.GetLastWriteTimeUtc(Full(path))));
            public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access) =>
                Task.FromResult<Stream>(new FileStream(Full(path), mode, access));
            public Task<Stream> OpenFileAsync(string path, FileMode mode, FileAccess access, FileShare share) =>
                Task.FromResult<Stream>(new FileStream(Full(path), mode, access, share));
        }

        /// <summary>Opens a URI as Android does: an ACTION_VIEW intent.</summary>
        public void OpenUriAction(Uri uri) =>
            context.StartActivity(new Intent(Intent.ActionView, global::Android.Net.Uri.Parse(uri.ToString())).SetFlags(ActivityFlags.NewTask));

        public void QuitApplication() => (context as Activity)?.Finish();

        public void StartTimer(TimeSpan interval, Func<bool> callback)
        {
            var handler = new Handler(Looper.MainLooper);
            void Tick() { if (callback()) handler.PostDelayed(Tick, (long)interval.TotalMilliseconds); }
            handler.PostDelayed(Tick, (long)interval.TotalMilliseconds);
        }

        /// <summary>
        /// Signals come from a thread-pool timer every 16 ms, posted to the main looper, whereas
        /// Xamarin.Forms on Android drives its ticker from a ValueAnimator tied to the display's
        /// frames.
        /// </summary>
        sealed class LooperTicker : Ticker
        {
            Timer timer;
            protected override void EnableTimer() =>
                timer = new Timer(_ => new Handler(Looper.MainLooper).Post(() => SendSignals(16)), null, 16, 16);
            protected override void DisableTimer() { timer?.Dispose(); timer = null; }
        }
    }

    /// <summary>
    /// Derives from plain Activity in this stub, whereas the Xamarin.Forms class of this name is an
    /// AppCompatActivity.
    /// </summary>
    public class FormsAppCompatActivity : Activity
    {
        Application application;
        bool started;

        /// <summary>Shows the Application's pages in this activity.</summary>
        protected void LoadApplication(Application application)
        {
            this.application = application ?? throw new ArgumentNullException(nameof(application));
            Application.SetCurrentApplication(application);
            Platform.Current = new Platform(this, application);
        }

        protected override void OnStart()
        {
            base.OnStart();
            if (application != null && !started) { started = true; application.SendStart(); }
        }

        protected override void OnResume()
        {
            base.OnResume();
            Platform.Current?.Refresh();
        }

        /// <summary>Back goes to Xamarin.Forms first; only when no page takes it does the activity finish.</summary>
        public override void OnBackPressed()
        {
            if (application?.MainPage?.SendBackButtonPressed() == true) return;
            base.OnBackPressed();
        }
    }

    /// <summary>
    /// Keeps the Application's visible page on the activity's screen: on every frame it works out the
    /// visible page, sends Appearing/Disappearing as it changes, and gives each element of it the
    /// renderer that an ExportRenderer attribute registers for its type. It also shows the alerts pages ask for.
    /// </summary>
    public class Platform
    {
        static readonly ConditionalWeakTable<VisualElement, IVisualElementRenderer> renderers = new ConditionalWeakTable<VisualElement, IVisualElementRenderer>();
        readonly Context context;
        readonly Application application;
        readonly Handler frames = new Handler(Looper.MainLooper);

        public static Platform Current { get; internal set; }
        public Page VisiblePage { get; private set; }
        Page shownPage;
        /// <summary>Alerts on screen, oldest first; answer one with Answer.</summary>
        public List<AlertArguments> Alerts { get; } = new List<AlertArguments>();
        /// <summary>Popup pages shown over the visible page, if a popup library puts them here.</summary>
        public static Func<IReadOnlyList<Page>> PopupStack = () => new Page[0];

        internal Platform(Context context, Application application)
        {
            this.context = context;
            this.application = application;
            // Alerts are only queued and logged here until Answer is called, whereas Xamarin.Forms
            // on Android shows an AlertDialog whose buttons set the result.
            MessagingCenter.Subscribe<Page, AlertArguments>(this, Page.AlertSignalName, (page, args) =>
            {
                Alerts.Add(args);
                ActivityThread.Write("Alert: " + args.Title + " | " + args.Message + " [" + args.Accept + (args.Cancel != null ? "/" + args.Cancel : "") + "]");
            });
            Frame();
        }

        public void Answer(AlertArguments alert, bool accept)
        {
            Alerts.Remove(alert);
            alert.SetResult(accept);
        }

        /// <summary>
        /// Polls every 50 ms on the main looper by reposting itself, whereas Xamarin.Forms updates
        /// the screen in response to page and navigation events rather than on a timer.
        /// </summary>
        void Frame()
        {
            frames.PostDelayed(Frame, 50);
            Refresh();
        }

        /// <summary>One frame: the visible page is found and told that it appears; the pages on screen are rendered.</summary>
        public void Refresh()
        {
            // A popup lies over the page: the page stays on screen and gets no Disappearing.
            var page = FindVisible(application.MainPage);
            if (page != shownPage)
            {
                shownPage?.SendDisappearing();
                shownPage = page;
                page?.SendAppearing();
            }
            VisiblePage = PopupStack().LastOrDefault() ?? page;
            Render(application.MainPage);
            foreach (var p in application.MainPage?.Navigation.ModalStack.Concat(PopupStack()) ?? Enumerable.Empty<Page>()) Render(p);
        }

        Page FindVisible(Page page)
        {
            if (page == null) return null;
            var modal = page.Navigation.ModalStack.LastOrDefault();
            if (modal != null) return FindVisible(modal);
            switch (page)
            {
                case MasterDetailPage md: return FindVisible(md.IsPresented ? md.Master : md.Detail);
                case NavigationPage np: return FindVisible(np.CurrentPage);
                case TabbedPage tp: return FindVisible(tp.CurrentPage);
                default: return page;
            }
        }

        void Render(Element element)
        {
            if (element == null) return;
            if (element is VisualElement ve)
            {
                ve.IsPlatformEnabled = true;
                if (GetRenderer(ve) == null) CreateRendererWithContext(ve, context);
            }
            foreach (var child in ((IElementController)element).LogicalChildren.ToList()) Render(child);
        }

        public static IVisualElementRenderer GetRenderer(VisualElement element) =>
            renderers.TryGetValue(element, out var r) ? r : null;

        public static void SetRenderer(VisualElement element, IVisualElementRenderer renderer) =>
            renderers.AddOrUpdate(element, renderer);

        /// <summary>The renderer registered for the element's type (or a base type), set to the element.</summary>
        public static IVisualElementRenderer CreateRendererWithContext(VisualElement element, Context context)
        {
            var type = Registrar.Registered.GetHandlerTypeForObject(element);
            if (type == null || !typeof(IVisualElementRenderer).IsAssignableFrom(type)) return null;
            var withContext = type.GetConstructor(new[] { typeof(Context) });
            var renderer = (IVisualElementRenderer)(withContext != null ? withContext.Invoke(new object[] { context }) : Activator.CreateInstance(type));
            SetRenderer(element, renderer);
            renderer.SetElement(element);
            return renderer;
        }
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class ExportRendererAttribute : HandlerAttribute
    {
        public ExportRendererAttribute(Type handler, Type target) : base(handler, target) { }
    }

    public class ElementChangedEventArgs<TElement> : EventArgs where TElement : Element
    {
        public ElementChangedEventArgs(TElement oldElement, TElement newElement) { OldElement = oldElement; NewElement = newElement; }
        public TElement OldElement { get; }
        public TElement NewElement { get; }
    }

    public interface IVisualElementRenderer : IRegisterable, IDisposable
    {
        VisualElement Element { get; }
        AView View { get; }
        void SetElement(VisualElement element);
    }

    public abstract class VisualElementRenderer<TElement> : global::Android.Views.ViewGroup, IVisualElementRenderer where TElement : VisualElement
    {
        protected VisualElementRenderer(Context context) : base(context) { }

        public TElement Element { get; private set; }
        VisualElement IVisualElementRenderer.Element => Element;
        AView IVisualElementRenderer.View => this;


        void IVisualElementRenderer.SetElement(VisualElement element) => SetElement((TElement)element);

        public void SetElement(TElement element)
        {
            var old = Element;
            if (old != null) old.PropertyChanged -= OnElementPropertyChanged;
            Element = element;
            if (element != null) element.PropertyChanged += OnElementPropertyChanged;
            OnElementChanged(new ElementChangedEventArgs<TElement>(old, element));
        }

        protected virtual void OnElementChanged(ElementChangedEventArgs<TElement> e) { }
        protected virtual void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e) { }
    }

    public abstract class ViewRenderer<TView, TNativeView> : VisualElementRenderer<TView> where TView : View where TNativeView : AView
    {
        protected ViewRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use ViewRenderer(Context) instead.")]
        protected ViewRenderer() : base(Forms.Context) { }

        public TNativeView Control { get; private set; }

        protected virtual TNativeView CreateNativeControl() => default(TNativeView);

        protected void SetNativeControl(TNativeView control)
        {
            if (Control != null) RemoveView(Control);
            Control = control;
            if (control == null) return;
            AddView(control);
            control.Enabled = Element == null || Element.IsEnabled;
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            if (Control != null && e.PropertyName == VisualElement.IsEnabledProperty.PropertyName)
                Control.Enabled = Element.IsEnabled;
        }
    }

    public class ButtonRenderer : ViewRenderer<Button, global::Android.Widget.Button>
    {
        public ButtonRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use ButtonRenderer(Context) instead.")]
        public ButtonRenderer() { }

        protected override global::Android.Widget.Button CreateNativeControl() => new global::Android.Widget.Button(Context);

        protected override void OnElementChanged(ElementChangedEventArgs<Button> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement == null) return;
            if (Control == null)
            {
                SetNativeControl(CreateNativeControl());
                Control.Click += (s, a) => ((IButtonController)Element)?.SendClicked();
            }
            Control.Text = e.NewElement.Text;
            Control.TextSize = (float)e.NewElement.FontSize;
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            if (e.PropertyName == Button.TextProperty.PropertyName) Control.Text = Element.Text;
        }
    }

    public class LabelRenderer : ViewRenderer<Label, global::Android.Widget.TextView>
    {
        public LabelRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use LabelRenderer(Context) instead.")]
        public LabelRenderer() { }

        protected override void OnElementChanged(ElementChangedEventArgs<Label> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement == null) return;
            if (Control == null) SetNativeControl(new global::Android.Widget.TextView(Context));
            Control.Text = e.NewElement.Text;
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            if (e.PropertyName == Label.TextProperty.PropertyName) Control.Text = Element.Text;
        }
    }

    public class EntryRenderer : ViewRenderer<Entry, global::Android.Widget.EditText>
    {
        public EntryRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use EntryRenderer(Context) instead.")]
        public EntryRenderer() { }

        protected override void OnElementChanged(ElementChangedEventArgs<Entry> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement == null) return;
            if (Control == null)
            {
                SetNativeControl(new global::Android.Widget.EditText(Context));
                Control.TextChanged += (s, a) => { if (Element != null && Element.Text != Control.Text) Element.Text = Control.Text; };
            }
            Control.Text = e.NewElement.Text;
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            if (e.PropertyName == Entry.TextProperty.PropertyName && Control.Text != (Element.Text ?? "")) Control.Text = Element.Text;
        }
    }

    public class EditorRenderer : ViewRenderer<Editor, global::Android.Widget.EditText>
    {
        public EditorRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use EditorRenderer(Context) instead.")]
        public EditorRenderer() { }

        protected override void OnElementChanged(ElementChangedEventArgs<Editor> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement != null && Control == null) SetNativeControl(new global::Android.Widget.EditText(Context));
            if (e.NewElement != null) Control.Text = e.NewElement.Text;
        }
    }

    public class SliderRenderer : ViewRenderer<Slider, global::Android.Widget.SeekBar>
    {
        public SliderRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use SliderRenderer(Context) instead.")]
        public SliderRenderer() { }

        protected override void OnElementChanged(ElementChangedEventArgs<Slider> e)
        {
            base.OnElementChanged(e);
            if (e.NewElement != null && Control == null) SetNativeControl(new global::Android.Widget.SeekBar(Context));
        }
    }

    public class CellRenderer : IRegisterable
    {
        protected virtual AView GetCellCore(Cell item, AView convertView, global::Android.Views.ViewGroup parent, Context context) =>
            new global::Android.Widget.LinearLayout(context);
    }

    public class ViewCellRenderer : CellRenderer
    {
        protected override AView GetCellCore(Cell item, AView convertView, global::Android.Views.ViewGroup parent, Context context)
        {
            var view = (item as ViewCell)?.View;
            return (view != null ? Platform.CreateRendererWithContext(view, context)?.View : null) ?? base.GetCellCore(item, convertView, parent, context);
        }
    }

    public static class ColorExtensions
    {
        public static AColor ToAndroid(this Color self)
        {
            int C(double v) => (int)Math.Round(255 * Math.Max(0, Math.Min(1, v)));
            return new AColor(C(self.R), C(self.G), C(self.B), C(self.A));
        }
    }
}

namespace Xamarin.Forms
{
    using Xamarin.Forms.Platform.Android;

    public static class Forms
    {
        public static bool IsInitialized { get; private set; }
        public static AndroidTitleBarVisibility TitleBarVisibility { get; private set; }

        [Obsolete("Context is obsolete as of version 2.5. Please use a local context instead.")]
        public static Context Context { get; private set; }

        public static void Init(Context activity, Bundle bundle)
        {
            Context = activity;
            Device.PlatformServices = new AndroidPlatformServices(activity);
            Device.Info = new AndroidDeviceInfo(activity);
            // Always Phone in this stub, whereas Xamarin.Forms on Android picks Tablet when the
            // smallest screen width is at least 600 dp.
            Device.SetIdiom(TargetIdiom.Phone);
            DependencyService.Register<ISystemResourcesProvider, SystemResourcesProvider>();
            if (!IsInitialized) Registrar.RegisterAll(new[] { typeof(ExportRendererAttribute) });
            IsInitialized = true;
        }

        public static void SetTitleBarVisibility(AndroidTitleBarVisibility visibility) => TitleBarVisibility = visibility;

        sealed class SystemResourcesProvider : ISystemResourcesProvider
        {
            /// <summary>
            /// An empty dictionary in this stub, whereas Xamarin.Forms on Android fills it with the
            /// device text styles, such as title, subtitle and body.
            /// </summary>
            public IResourceDictionary GetSystemResources() => new ResourceDictionary();
        }

        sealed class AndroidDeviceInfo : DeviceInfo
        {
            readonly Context context;
            public AndroidDeviceInfo(Context context) { this.context = context; }
            double Density => context.Resources.DisplayMetrics.Density;
            public override Size PixelScreenSize => new Size(context.Resources.DisplayMetrics.WidthPixels, context.Resources.DisplayMetrics.HeightPixels);
            public override Size ScaledScreenSize => new Size(PixelScreenSize.Width / Density, PixelScreenSize.Height / Density);
            public override double ScalingFactor => Density;
        }
    }

}

namespace Xamarin.Forms.Platform.Android.AppCompat
{
    public abstract class ViewRenderer<TView, TNativeView> : Xamarin.Forms.Platform.Android.ViewRenderer<TView, TNativeView>
        where TView : View where TNativeView : global::Android.Views.View
    {
        protected ViewRenderer(Context context) : base(context) { }
        [Obsolete("This constructor is obsolete as of version 2.5. Please use ViewRenderer(Context) instead.")]
        protected ViewRenderer() { }
    }
}
