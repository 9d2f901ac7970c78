// Stand-in for Mono.Android's Android.Views and Android.Views.InputMethods: a view tree, the layout
// inflater that builds it from the app's layout XML (ids from the app's aapt-made Resource class), windows and the keyboard.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Android.Content;
using Android.Graphics;
using Android.Graphics.Drawables;

namespace Android.Views
{
    public enum ViewStates { Visible = 0, Invisible = 4, Gone = 8 }

    [Flags]
    public enum GravityFlags { NoGravity = 0, Left = 3, Right = 5, CenterVertical = 16, CenterHorizontal = 1, Center = 17 }

    [Flags]
    public enum WindowManagerFlags { KeepScreenOn = 0x80, Fullscreen = 0x400 }

    public class Window : Java.Lang.Object
    {
        public WindowManagerFlags Flags { get; private set; }
        public void AddFlags(WindowManagerFlags flags) => Flags |= flags;
        public void ClearFlags(WindowManagerFlags flags) => Flags &= ~flags;
    }

    public class KeyEvent : Java.Lang.Object { }

    public class View : Java.Lang.Object
    {
        public View(Context context) { Context = context; }

        public Context Context { get; }
        public int Id { get; set; }
        public ViewGroup Parent { get; internal set; }
        public ViewStates Visibility { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Selected { get; set; }
        public bool FocusableInTouchMode { get; set; }
        public bool IsFocused { get; private set; }
        public Drawable Background { get; private set; }
        public int MinimumHeight { get; private set; }
        public int MinimumWidth { get; private set; }
        public int[] Padding { get; private set; } = new int[4];
        public object WindowToken => this;
        public IOnFocusChangeListener OnFocusChangeListener { get; set; }

        public event EventHandler Click;
        public event EventHandler<FocusChangeEventArgs> FocusChange;

        public void SetBackgroundColor(Color color) => Background = new ColorDrawable(color);
        public void SetBackground(Drawable background) => Background = background;
        public void SetPadding(int left, int top, int right, int bottom) => Padding = new[] { left, top, right, bottom };
        public void SetMinimumHeight(int h) => MinimumHeight = h;
        public void SetMinimumWidth(int w) => MinimumWidth = w;

        protected virtual void OnSizeChanged(int w, int h, int oldw, int oldh) { }

        public T FindViewById<T>(int id) where T : View => FindViewTraversal(id) as T;

        internal virtual View FindViewTraversal(int id) => Id == id ? this : null;

        /// <summary>A tap on the view.</summary>
        public virtual bool PerformClick() { Click?.Invoke(this, EventArgs.Empty); return Click != null; }

        /// <summary>
        /// Always succeeds, even for a view that cannot take focus, and never takes focus from
        /// another view, so several views can be focused at once, unlike Android.
        /// </summary>
        public bool RequestFocus() { SetFocused(true); return true; }
        public void ClearFocus() => SetFocused(false);

        void SetFocused(bool focused)
        {
            if (IsFocused == focused) return;
            IsFocused = focused;
            OnFocusChangeListener?.OnFocusChange(this, focused);
            FocusChange?.Invoke(this, new FocusChangeEventArgs(focused));
        }

        public interface IOnFocusChangeListener { void OnFocusChange(View v, bool hasFocus); }

        public class FocusChangeEventArgs : EventArgs
        {
            public FocusChangeEventArgs(bool hasFocus) { HasFocus = hasFocus; }
            public bool HasFocus { get; }
        }
    }

    public class ViewGroup : View
    {
        readonly List<View> children = new List<View>();
        public ViewGroup(Context context) : base(context) { }

        public int ChildCount => children.Count;
        public View GetChildAt(int index) => children[index];

        public void AddView(View child)
        {
            // A child that already has a parent is moved here, where Android throws instead.
            child.Parent?.RemoveView(child);
            children.Add(child);
            child.Parent = this;
        }

        public void RemoveView(View child)
        {
            if (children.Remove(child)) child.Parent = null;
        }

        internal override View FindViewTraversal(int id)
        {
            if (Id == id) return this;
            foreach (var c in children)
            {
                var v = c.FindViewTraversal(id);
                if (v != null) return v;
            }
            return null;
        }
    }

    /// <summary>Builds views from the app's layout XML files.</summary>
    public class LayoutInflater : Java.Lang.Object
    {
        static readonly XNamespace A = "http://schemas.android.com/apk/res/android";
        readonly Context context;
        LayoutInflater(Context context) { this.context = context; }

        public static LayoutInflater From(Context context) => new LayoutInflater(context);

        /// <summary>
        /// Returns the inflated view even when it is added to root, where Android returns root in
        /// that case.
        /// </summary>
        public View Inflate(int resource, ViewGroup root)
        {
            var xml = XDocument.Load(context.Resources.GetXmlPath(resource)).Root;
            var view = Build(xml);
            root?.AddView(view);
            return view;
        }

        View Build(XElement e)
        {
            var view = (View)Activator.CreateInstance(FindType(e.Name.LocalName), context);
            // Only id, visibility, text and hint are read, and text is used as written, without
            // resolving @string references as Android does.
            var id = (string)e.Attribute(A + "id");
            if (id != null)
                view.Id = context.Resources.GetIdentifier(id.Substring(id.IndexOf('/') + 1), "id");
            switch ((string)e.Attribute(A + "visibility"))
            {
                case "gone": view.Visibility = ViewStates.Gone; break;
                case "invisible": view.Visibility = ViewStates.Invisible; break;
            }
            var text = (string)e.Attribute(A + "text");
            if (text != null && view is Android.Widget.TextView tv) tv.Text = text;
            var hint = (string)e.Attribute(A + "hint");
            if (hint != null && view is Android.Support.Design.Widget.TextInputLayout til) til.Hint = hint;
            foreach (var child in e.Elements())
                ((ViewGroup)view).AddView(Build(child));
            return view;
        }

        /// <summary>A plain tag names a framework widget; a dotted tag names a library class.</summary>
        static Type FindType(string tag)
        {
            if (!tag.Contains('.'))
            {
                var t = typeof(View).Assembly.GetType("Android.Widget." + tag)
                        ?? typeof(View).Assembly.GetType("Android.Webkit." + tag)
                        ?? typeof(View).Assembly.GetType("Android.Views." + tag);
                return t ?? throw new InvalidOperationException("Binary XML: error inflating class " + tag);
            }
            return AppDomain.CurrentDomain.GetAssemblies().SelectMany(SafeTypes)
                       .FirstOrDefault(t => string.Equals(t.FullName, tag, StringComparison.OrdinalIgnoreCase) && typeof(View).IsAssignableFrom(t))
                   ?? throw new InvalidOperationException("Binary XML: error inflating class " + tag);
        }

        static IEnumerable<Type> SafeTypes(System.Reflection.Assembly a)
        {
            try { return a.GetTypes(); } catch { return Enumerable.Empty<Type>(); }
        }
    }
}

namespace Android.Views.InputMethods
{
    public enum ImeAction { None = 1, Go = 2, Search = 3, Send = 4, Next = 5, Done = 6 }
    [Flags]
    public enum HideSoftInputFlags { None = 0, ImplicitOnly = 1 }

    public class InputMethodManager : Java.Lang.Object
    {
        public bool HideSoftInputFromWindow(object windowToken, HideSoftInputFlags flags) => true;
    }
}
