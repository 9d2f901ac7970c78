// Stand-in for Mono.Android's Android.Widget and Android.Text: the widgets that the app's layouts
// and renderers use, with their text, state and events.
using System;
using System.Collections.Generic;
using Android.Content;
using Android.Content.Res;
using Android.Graphics;
using Android.Graphics.Drawables;
using Android.Text;
using Android.Views;
using Android.Views.InputMethods;

namespace Android.Widget
{
    public class TextView : View
    {
        string text = "";
        public TextView(Context context) : base(context) { }

        public string Text
        {
            get => text;
            set
            {
                var old = text;
                text = value ?? "";
                // The event fires only when the text really changes, while Android notifies its
                // listeners on every setText, same text or not.
                if (old != text) TextChanged?.Invoke(this, new TextChangedEventArgs(text));
            }
        }
        public Typeface Typeface { get; set; }
        public float TextSize { get; set; } = 14f;
        public Android.Util.ComplexUnitType TextSizeUnit { get; private set; } = Android.Util.ComplexUnitType.Sp;
        public ColorStateList TextColors { get; private set; } = new ColorStateList(new[] { new int[0] }, new[] { (int)Color.Black });
        public GravityFlags Gravity { get; set; }
        public InputTypes InputType { get; set; }
        public bool IncludeFontPadding { get; private set; } = true;
        public IInputFilter[] Filters { get; private set; } = new IInputFilter[0];
        public IOnEditorActionListener EditorActionListener { get; private set; }

        public event EventHandler<TextChangedEventArgs> TextChanged;

        public void SetTextColor(Color color) => TextColors = new ColorStateList(new[] { new int[0] }, new[] { (int)color });
        public void SetTextColor(ColorStateList colors) => TextColors = colors;
        /// <summary>
        /// Size and unit are kept as given, so TextSize reads back in that unit, where Android's
        /// getter gives pixels.
        /// </summary>
        public void SetTextSize(Android.Util.ComplexUnitType unit, float size) { TextSize = size; TextSizeUnit = unit; }
        /// <summary>
        /// The style is ignored, so no bold or italic is applied as Android would.
        /// </summary>
        public void SetTypeface(Typeface tf, TypefaceStyle style) => Typeface = tf;
        public void SetIncludeFontPadding(bool include) => IncludeFontPadding = include;
        public void SetFilters(IInputFilter[] filters) => Filters = filters;
        public void SetOnEditorActionListener(IOnEditorActionListener l) => EditorActionListener = l;

        public interface IOnEditorActionListener
        {
            bool OnEditorAction(TextView v, ImeAction actionId, KeyEvent e);
        }

    }

    public class EditText : TextView
    {
        public EditText(Context context) : base(context) { }
        public int SelectionStart { get; private set; }

        public void SetSelection(int index)
        {
            if (index < 0 || index > Text.Length) throw new IndexOutOfRangeException("setSelection " + index + " out of range");
            SelectionStart = index;
        }

        /// <summary>Typing: the filters apply, then the text changes.</summary>
        public void Type(string value)
        {
            foreach (var f in Filters)
                if (f is InputFilterLengthFilter lf && value.Length > lf.Max) value = value.Substring(0, lf.Max);
            Text = value;
            SelectionStart = Text.Length;
        }
    }

    public class Button : TextView { public Button(Context context) : base(context) { } }

    public class CompoundButton : Button
    {
        bool isChecked;
        public CompoundButton(Context context) : base(context) { }
        public bool Checked
        {
            get => isChecked;
            set { if (isChecked == value) return; isChecked = value; CheckedChange?.Invoke(this, new CheckedChangeEventArgs(value)); }
        }
        public ColorStateList ButtonTintList { get; set; }
        public event EventHandler<CheckedChangeEventArgs> CheckedChange;

        public override bool PerformClick() { Checked = !Checked; return base.PerformClick(); }

        public class CheckedChangeEventArgs : EventArgs
        {
            public CheckedChangeEventArgs(bool isChecked) { IsChecked = isChecked; }
            public bool IsChecked { get; }
        }
    }

    public class CheckBox : CompoundButton { public CheckBox(Context context) : base(context) { } }

    public class ImageView : View
    {
        public ImageView(Context context) : base(context) { }
        public int ImageResource { get; private set; }
        public void SetImageResource(int resId) => ImageResource = resId;
    }

    public class ProgressBar : View
    {
        public ProgressBar(Context context) : base(context) { }
        public Drawable ProgressDrawable { get; set; } = new ColorDrawable(Color.Gray);
    }

    public class SeekBar : ProgressBar
    {
        public SeekBar(Context context) : base(context) { }
        public Drawable Thumb { get; set; } = new ColorDrawable(Color.Gray);
    }

    public class LinearLayout : ViewGroup { public LinearLayout(Context context) : base(context) { } }
    public class FrameLayout : ViewGroup { public FrameLayout(Context context) : base(context) { } }
    public class RelativeLayout : ViewGroup { public RelativeLayout(Context context) : base(context) { } }
    public class AbsoluteLayout : ViewGroup { public AbsoluteLayout(Context context) : base(context) { } }

    public interface ISpinnerAdapter
    {
        int Count { get; }
        View GetView(int position, View convertView, ViewGroup parent);
        View GetDropDownView(int position, View convertView, ViewGroup parent);
    }

    public class ArrayAdapter<T> : Java.Lang.Object, ISpinnerAdapter
    {
        readonly Context context;
        readonly List<T> items;
        public ArrayAdapter(Context context, int resource, IList<T> objects)
        {
            this.context = context; Resource = resource; items = new List<T>(objects);
        }
        public int Resource { get; }
        public int DropDownViewResource { get; private set; }
        public int Count => items.Count;
        public void SetDropDownViewResource(int resource) => DropDownViewResource = resource;

        // The framework's simple_spinner_item layouts are a single TextView.
        public virtual View GetView(int position, View convertView, ViewGroup parent) =>
            new TextView(context) { Text = items[position]?.ToString() };
        /// <summary>
        /// Like GetView, this makes a new TextView on each call, ignoring convertView and the
        /// layout resource, where Android reuses convertView and inflates that layout.
        /// </summary>
        public virtual View GetDropDownView(int position, View convertView, ViewGroup parent) =>
            new TextView(context) { Text = items[position]?.ToString() };
    }

    public class AdapterView : ViewGroup
    {
        public AdapterView(Context context) : base(context) { }
        public int SelectedItemPosition { get; private set; } = -1;
        public event EventHandler<ItemSelectedEventArgs> ItemSelected;

        public virtual void SetSelection(int position)
        {
            if (SelectedItemPosition == position) return;
            SelectedItemPosition = position;
            if (position >= 0) ItemSelected?.Invoke(this, new ItemSelectedEventArgs(position));
        }

        public class ItemSelectedEventArgs : EventArgs
        {
            public ItemSelectedEventArgs(int position) { Position = position; }
            public int Position { get; }
        }
    }

    public class Spinner : AdapterView
    {
        public Spinner(Context context) : base(context) { }
        public ISpinnerAdapter Adapter { get; set; }
    }

    public enum ToastLength { Short = 0, Long = 1 }

    public class Toast : Java.Lang.Object
    {
        readonly string text;
        Toast(string text) { this.text = text; }
        /// <summary>
        /// Duration is ignored, and Show draws nothing: the text only goes to the ActivityThread
        /// log.
        /// </summary>
        public static Toast MakeText(Context context, string text, ToastLength duration) => new Toast(text);
        public void Show() => Android.App.ActivityThread.Write("Toast: " + text);
    }
}

namespace Android.Text
{
    [Flags]
    public enum InputTypes
    {
        Null = 0, ClassText = 1, ClassNumber = 2, ClassPhone = 3,
        TextVariationEmailAddress = 0x20, TextVariationPassword = 0x80
    }

    public interface IInputFilter { }

    public class InputFilterLengthFilter : Java.Lang.Object, IInputFilter
    {
        public InputFilterLengthFilter(int max) { Max = max; }
        public int Max { get; }
    }

    public class TextChangedEventArgs : EventArgs
    {
        public TextChangedEventArgs(string text) { Text = text; }
        public IEnumerable<char> Text { get; }
    }
}
