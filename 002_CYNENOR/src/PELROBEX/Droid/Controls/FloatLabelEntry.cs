/*
 * Extends Entry with three bindable settings for its renderer. Each wrapper property reads or
 * writes its BindableProperty through GetValue and SetValue, so XAML bindings and styles reach the
 * same stored value.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>An entry with a floating label, drawn by FloatLabelRenderer.</summary>
    public class FloatLabelEntry : Entry
    {
        /// <summary>
        /// Off by default. The flag and the decimal below are only stored here; nothing in this
        /// class formats the entry's text.
        /// </summary>
        public static readonly BindableProperty IsFormatNumberProperty = BindableProperty.Create(nameof(IsFormatNumber), typeof(bool), typeof(FloatLabelEntry), false);
        /// <summary>
        /// The default is written as 0m because BindableProperty.Create throws when the default
        /// value's type does not fit the declared type, and a plain 0 is an int, not a decimal.
        /// </summary>
        public static readonly BindableProperty OriginalValueProperty = BindableProperty.Create(nameof(OriginalValue), typeof(decimal), typeof(FloatLabelEntry), 0m);
        public static readonly BindableProperty HintColorProperty = BindableProperty.Create(nameof(HintColor), typeof(Color), typeof(FloatLabelEntry), Color.Default);

        public bool IsFormatNumber
        {
            get { return (bool)GetValue(IsFormatNumberProperty); }
            set { SetValue(IsFormatNumberProperty, value); }
        }

        public decimal OriginalValue
        {
            get { return (decimal)GetValue(OriginalValueProperty); }
            set { SetValue(OriginalValueProperty, value); }
        }

        public Color HintColor
        {
            get { return (Color)GetValue(HintColorProperty); }
            set { SetValue(HintColorProperty, value); }
        }
    }
}
