/*
 * Android renderer for FloatLabelEntry that inflates a layout holding a TextInputLayout and keeps
 * it in sync with the Forms element; the layout's floating hint shows the Placeholder.
 * OnElementChanged builds the view once and pushes every property through the Set* methods, and
 * OnElementPropertyChanged calls the matching setter for each changed property. Typing flows back
 * through EditTextOnTextChanged into Element.Text, optionally reformatted as a grouped number. The
 * IsTextChanged flag stops that write from bouncing back through SetText or TextChanged.
 */
using System;
using System.ComponentModel;
using PELROBEX.Droid.Renderers;
using Android.Content;
using Android.Graphics;
using Android.Runtime;
using Android.Support.Design.Widget;
using Android.Text;
using PRINETOR.Core;
using Android.Widget;
using Android.Views;
using Android.Views.InputMethods;
using PRINETOR.Xamarin.Controls;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using AView = Android.Views.View;

[assembly: ExportRenderer(typeof(FloatLabelEntry), typeof(FloatLabelRenderer))]
namespace PELROBEX.Droid.Renderers
{
    public class FloatLabelRenderer : Xamarin.Forms.Platform.Android.AppCompat.ViewRenderer<FloatLabelEntry, AView>
    {
        /// <summary>
        /// Forwards native focus changes to the Forms element's Focus and Unfocus, so the element's
        /// focus state follows the EditText.
        /// </summary>
        public class OnFocusListener : Java.Lang.Object, AView.IOnFocusChangeListener
        {
            private FloatLabelEntry Entry;

            public OnFocusListener(FloatLabelEntry entry)
            {
                this.Entry = entry;
            }

            public void OnFocusChange(AView v, bool hasFocus)
            {
                if (hasFocus)
                {
                    Entry.Focus();
                }
                else
                {
                    Entry.Unfocus();
                }
            }
        }

        public class OnEditorActionListener : Java.Lang.Object, TextView.IOnEditorActionListener
        {
            private FloatLabelEntry Entry;

            public OnEditorActionListener(FloatLabelEntry entry)
            {
                this.Entry = entry;
            }

            public bool OnEditorAction(TextView v, [GeneratedEnum] ImeAction actionId, KeyEvent e)
            {
                // Next and Done both hide the soft keyboard and return true, which marks the
                // action as handled so Android skips its default handling; every other action
                // returns false and keeps the default.
                if (actionId == ImeAction.Next)
                {
                    var imm = (InputMethodManager)v.Context.GetSystemService(Context.InputMethodService);
                    imm.HideSoftInputFromWindow(v.WindowToken, HideSoftInputFlags.None);

                    return true;
                }

                if (actionId == ImeAction.Done)
                {
                    var imm = (InputMethodManager)v.Context.GetSystemService(Context.InputMethodService);
                    imm.HideSoftInputFromWindow(v.WindowToken, HideSoftInputFlags.None);

                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Filled on the first read of NativeView by finding the TextInputLayout inside the
        /// inflated layout.
        /// </summary>
        private TextInputLayout _nativeView;
        /// <summary>
        /// True while EditTextOnTextChanged writes text back; SetText and nested TextChanged events
        /// skip their work while it is set.
        /// </summary>
        private bool IsTextChanged;

        /// <summary>
        /// The first read needs the inflated layout to be in place already, because
        /// InitializeNativeView looks for the TextInputLayout among this renderer's children.
        /// </summary>
        private TextInputLayout NativeView
        {
            get { return _nativeView ?? (_nativeView = this.InitializeNativeView()); }
        }

        public FloatLabelRenderer(Context context) : base(context)
        {

        }

        protected override void OnElementChanged(ElementChangedEventArgs<FloatLabelEntry> e)
        {
            base.OnElementChanged(e);

            // The native view is built only on the first attach; later element swaps keep the
            // existing view and listeners.
            if (e.OldElement == null)
            {
                var newView = this.CreateNativeControl();
                this.SetNativeControl(newView);

                // Order matters here. SetIsEnabled runs after SetTextColor and overwrites the text
                // colour it set. SetKeyboard runs after SetIsPassword, so a non-password field
                // ends with the input type for its Keyboard.
                NativeView.EditText.SetIncludeFontPadding(false);
                this.SetText();
                this.SetHintText();
                this.SetBackgroundColor();
                this.SetTextColor();
                this.SetIsPassword();
                this.SetIsEnabled();
                this.SetKeyboard();
                this.SetMaxLength();
                this.SetTextAlign();
            }
        }

        protected override void OnElementPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);

            if (e.PropertyName == Entry.PlaceholderProperty.PropertyName)
            {
                this.SetHintText();
            }

            if (e.PropertyName == Entry.TextColorProperty.PropertyName)
            {
                this.SetTextColor();
            }

            if (e.PropertyName == VisualElement.BackgroundColorProperty.PropertyName)
            {
                this.SetBackgroundColor();
            }

            // SetKeyboard follows SetIsPassword so that leaving password mode restores the
            // Keyboard's input type; SetKeyboard itself changes nothing while IsPassword is true.
            if (e.PropertyName == Entry.IsPasswordProperty.PropertyName)
            {
                this.SetIsPassword();
                this.SetKeyboard();
            }

            if (e.PropertyName == Entry.TextProperty.PropertyName)
            {
                this.SetText();
            }

            if (e.PropertyName == Entry.IsEnabledProperty.PropertyName)
            {
                this.SetIsEnabled();
            }

            if (e.PropertyName == Entry.KeyboardProperty.PropertyName)
            {
                this.SetKeyboard();
            }

            if (e.PropertyName == FloatLabelEntry.MaxLengthProperty.PropertyName)
            {
                this.SetMaxLength();
            }

            if (e.PropertyName == Entry.HorizontalTextAlignmentProperty.PropertyName)
            {
                this.SetTextAlign();
            }
        }

        private void SetMaxLength()
        {
            // Only a positive MaxLength installs a length filter, and that filter replaces any
            // existing ones; zero or less leaves the current filters in place.
            if (Element.MaxLength > 0)
            {
                NativeView.EditText.SetFilters(new IInputFilter[]
                {
                    new InputFilterLengthFilter(Element.MaxLength)
                });
            }
        }

        private void EditTextOnTextChanged(object sender, global::Android.Text.TextChangedEventArgs textChangedEventArgs)
        {
            // Skips while IsTextChanged is set, which is the case when this handler's own write to
            // EditText.Text raises TextChanged again.
            if (this.Element != null & !IsTextChanged)
            {
                var cursorPosition = NativeView.EditText.SelectionStart;

                // Set before writing Element.Text, whose property change calls SetText; SetText
                // sees the flag and leaves the EditText alone.
                IsTextChanged = true;

                if (Element.IsFormatNumber)
                {
                    var value = textChangedEventArgs.Text.ToNumberString("{0:#,0}");
                    // A result of "0" or empty falls back to Element.OriginalValue when that is
                    // positive; otherwise a bare "0" is cleared to an empty field.
                    if ((value == "0" || value == string.Empty) && Element.OriginalValue > 0)
                    {
                        value = Element.OriginalValue.ToNumberString("{0:#,0}");
                    }
                    else if (value == "0")
                    {
                        value = string.Empty;
                    }

                    Element.Text = value;
                    // This write raises TextChanged again, and the still-set flag makes the
                    // handler ignore it.
                    NativeView.EditText.Text = value;

                    IsTextChanged = false;

                    if (this.NativeView != null && this.NativeView.EditText != null && !string.IsNullOrEmpty(Element.Text) && NativeView.EditText.IsFocused)
                    {
                        // The cursor moves by the length change that formatting caused, clamped to
                        // 0..value.Length. For example, typing the fifth digit of "12345" leaves
                        // the cursor at 5; if formatting yields "12,345", the new cursor is 5 + 6
                        // - 5 = 6, after the last digit.
                        var NewLength = value.Length;
                        NativeView.EditText.SetSelection(Math.Max(0, Math.Min(NewLength, cursorPosition + value.Length - ((textChangedEventArgs.Text == null) ? "" : textChangedEventArgs.Text.ToString()).Length)));
                    }
                }
                else
                {
                    // Unformatted text is copied through unchanged, and the cursor keeps its place
                    // clamped to the new length.
                    Element.Text = textChangedEventArgs.Text.ToString();
                    IsTextChanged = false;

                    if (this.NativeView != null && this.NativeView.EditText != null && !string.IsNullOrEmpty(Element.Text) && NativeView.EditText.IsFocused)
                    {
                        NativeView.EditText.SetSelection(Math.Min(cursorPosition, Element.Text.Length));
                    }
                }
            }
        }

        /// <summary>
        /// Sets the enabled state on both the layout and the EditText, then picks the text colour.
        /// It is gray when disabled, white when HintColor is White, which is when the white layout
        /// is inflated, and Rgb(51, 51, 51) otherwise.
        /// </summary>
        private void SetIsEnabled()
        {
            NativeView.Enabled = this.Element.IsEnabled;
            NativeView.EditText.Enabled = Element.IsEnabled;
            if (!this.Element.IsEnabled)
            {
                this.NativeView.EditText.SetTextColor(global::Android.Graphics.Color.Gray);
            }
            else if ((this.Element != null) && (this.Element.HintColor == Xamarin.Forms.Color.White))
            {
                this.NativeView.EditText.SetTextColor(global::Android.Graphics.Color.Rgb(255, 255, 255));
            }
            else
            {
                this.NativeView.EditText.SetTextColor(global::Android.Graphics.Color.Rgb(51, 51, 51));
            }
        }

        private void SetText()
        {
            // Skipped while the user's edit is being copied into Element.Text, so the EditText and
            // its cursor are not reset mid-edit. Otherwise the regular THSarabun face is reapplied
            // and the text is set, formatted as a grouped number when IsFormatNumber is true.
            if (!IsTextChanged)
            {
                Typeface face = Typeface.CreateFromAsset(base.Context.Assets, "THSarabun.ttf");

                NativeView.EditText.SetTypeface(face, TypefaceStyle.Normal);

                if (Element.IsFormatNumber)
                {
                    NativeView.EditText.Text = Element.Text.ToNumberString("{0:#,0}");
                }
                else
                {
                    NativeView.EditText.Text = Element.Text;
                }
            }
        }

        /// <summary>
        /// Maps Numeric, Email, Telephone and Default to an input type; any other Keyboard, or any
        /// password field, leaves the input type unchanged.
        /// </summary>
        private void SetKeyboard()
        {
            if (Element.Keyboard == Keyboard.Numeric && !Element.IsPassword)
            {
                NativeView.EditText.InputType = InputTypes.ClassNumber;
            }
            else if (Element.Keyboard == Keyboard.Email && !Element.IsPassword)
            {
                NativeView.EditText.InputType = InputTypes.TextVariationEmailAddress;
            }
            else if (Element.Keyboard == Keyboard.Telephone && !Element.IsPassword)
            {
                NativeView.EditText.InputType = InputTypes.ClassPhone;
            }
            else if (Element.Keyboard == Keyboard.Default && !Element.IsPassword)
            {
                NativeView.EditText.InputType = InputTypes.ClassText;
            }
        }

        /// <summary>
        /// Password mode sets plain text plus the password variation. Switching it off reverts only
        /// that exact combination to plain text and leaves other input types untouched.
        /// </summary>
        private void SetIsPassword()
        {
            NativeView.EditText.InputType = Element.IsPassword
                ? InputTypes.ClassText | InputTypes.TextVariationPassword
                : (NativeView.EditText.InputType == (InputTypes.ClassText | InputTypes.TextVariationPassword)
                    ? InputTypes.ClassText
                    : NativeView.EditText.InputType);
        }

        public void SetBackgroundColor()
        {
            this.NativeView.SetBackgroundColor(Element.BackgroundColor.ToAndroid());
        }

        private void SetHintText()
        {
            this.NativeView.Hint = Element.Placeholder;
        }

        private void SetTextColor()
        {
            // For the default colour, the EditText's own current colour list is set back on it, so
            // the existing colours stay.
            if (Element.TextColor == Xamarin.Forms.Color.Default)
            {
                NativeView.EditText.SetTextColor(NativeView.EditText.TextColors);
            }
            else
            {
                NativeView.EditText.SetTextColor(Element.TextColor.ToAndroid());
            }
        }

        /// <summary>
        /// Start, Center and End map to Left, Center and Right gravity; any other value leaves
        /// gravity as it is.
        /// </summary>
        private void SetTextAlign()
        {
            if (Element.HorizontalTextAlignment == Xamarin.Forms.TextAlignment.Start)
            {
                NativeView.EditText.Gravity = GravityFlags.Left;
            }
            else if (Element.HorizontalTextAlignment == Xamarin.Forms.TextAlignment.Center)
            {
                NativeView.EditText.Gravity = GravityFlags.Center;
            }
            else if (Element.HorizontalTextAlignment == Xamarin.Forms.TextAlignment.End)
            {
                NativeView.EditText.Gravity = GravityFlags.Right;
            }
        }

        /// <summary>
        /// Attaches the editor-action, text-changed and focus listeners, bound to whatever Element
        /// is current at the call. It then makes both views focusable in touch mode and sets the
        /// THSarabun face on the layout itself.
        /// </summary>
        private TextInputLayout InitializeNativeView()
        {
            var nativeView = FindViewById<TextInputLayout>(PELROBEX.Droid.Resource.Id.floating_label_entry_layout);

            nativeView.EditText.SetOnEditorActionListener(new OnEditorActionListener(Element));
            nativeView.EditText.TextChanged += EditTextOnTextChanged;

            nativeView.EditText.OnFocusChangeListener = new OnFocusListener(Element);
            nativeView.EditText.FocusableInTouchMode = true;
            nativeView.FocusableInTouchMode = true;

            Typeface face = Typeface.CreateFromAsset(base.Context.Assets, "THSarabun.ttf");

            nativeView.Typeface = face;
            return nativeView;
        }

        protected override AView CreateNativeControl()
        {
            // A HintColor of White selects the white variant of the layout; any other colour, or a
            // missing element, uses the standard one.
            if (this.Element != null && this.Element.HintColor == Xamarin.Forms.Color.White)
            {
                return LayoutInflater.From(Context).Inflate(PELROBEX.Droid.Resource.Layout.floating_label_entry_white, null);
            }
            return LayoutInflater.From(Context).Inflate(PELROBEX.Droid.Resource.Layout.floating_label_entry, null);
        }
    }
}
