/*
 * Renders a BindablePicker as a MaterialSpinner inflated from a layout resource, with the Text of
 * each ItemsSource entry as a row and PlaceHolder as the floating label. OnElementChanged builds
 * and attaches the native view on first attachment, pushes placeholder, items and selection into
 * it, then subscribes to selection and focus events. The spinner is found by id inside the
 * attached layout and cached, so every Set method must run after SetNativeControl. User picks
 * write Element.SelectedIndex back, and MaterialSpinnerAdapter styles each row with the asset font
 * at 24 dp.
 */
using System;
using System.Linq;
using Android.Views;
using Android.Widget;
using PELROBEX.Droid.Renderers;
using FR.Ganfra.Materialspinner;
using PRINETOR.Xamarin.Controls;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using AView = Android.Views.View;
using AColor = Android.Graphics.Color;
using PRINETOR.Xamarin.DTOs;
using Android.Graphics;
using Android.Content;
using ALM.Droid;

namespace PELROBEX.Droid.Renderers
{
    public class BindablePickerRenderer : Xamarin.Forms.Platform.Android.AppCompat.ViewRenderer<BindablePicker, AView> 
    {
        /// <summary>
        /// Cached spinner, filled by the first read of NativeView that finds it.
        /// </summary>
        MaterialSpinner _nativeView;
        public BindablePickerRenderer()
        {}

        MaterialSpinner NativeView
        {
            // A null lookup result is not cached, because ?? sees null again on the next read and
            // retries the lookup.
            get { return _nativeView ?? (_nativeView = InitializeNativeView()); }
        }
        protected override AView CreateNativeControl()
        {
            AView view = null;
            // API 21 (Lollipop) and newer inflate the Spinner layout and older versions
            // SpinnerCompat. The spinner lookup needs the spinnerProvince id to be present in
            // either one.
            if (Android.OS.Build.VERSION.SdkInt >= Android.OS.BuildVersionCodes.Lollipop)
            {
                view = LayoutInflater.From(Context).Inflate(Resource.Layout.Spinner, null);
            }
            else
            {
                view = LayoutInflater.From(Context).Inflate(Resource.Layout.SpinnerCompat, null);
            }
            // Minimum height is 78 dp converted to pixels by ConvertDpToPx.
            view.SetMinimumHeight(ConvertDpToPx(78));
            ViewGroup container = view as ViewGroup;
            if (container != null)
            {
                int childrenCount = container.ChildCount;
            }
            return view;
        }
        int ConvertDpToPx(int dp)
        {
            var metrics = MainActivity.Context.Resources.DisplayMetrics;
            // Scales by the physical horizontal dpi over 160 (DisplayMetricsDensity.Default). For
            // example, an Xdpi of 420 gives 78 × 2.625 = 204.75, which rounds to 205 px.
            int px = (int)Math.Round(dp * (metrics.Xdpi / (float)Android.Util.DisplayMetricsDensity.Default));
            return px;
        }
        protected override void OnElementChanged(ElementChangedEventArgs<BindablePicker> e)
        {
            base.OnElementChanged(e);

            // Builds only when there was no previous element. Handing the renderer a new element
            // later neither rebuilds the view nor subscribes again.
            if (e.OldElement == null)
            {
                // SetNativeControl must run before the Set calls because NativeView searches this
                // renderer's child views, which exist only once the inflated view is attached.
                AView view = CreateNativeControl();
                SetNativeControl(view);
                SetTextColor();
                SetPlaceHolder();
                SetItemSource();
                SetSelectedValue();
                // Handlers are attached after the initial values are pushed in.
                NativeView.ItemSelected += NativeView_ItemSelected;
                NativeView.FocusChange += NativeView_FocusChange;
            }
        }

        private void NativeView_FocusChange(object sender, AView.FocusChangeEventArgs e)
        {
            // Passes native focus changes on to the Forms element, so its own focus state and
            // events follow the spinner.
            if (e.HasFocus)
                this.Element.Focus();
            else
                this.Element.Unfocus();
        }

        private void NativeView_ItemSelected(object sender, AdapterView.ItemSelectedEventArgs e)
        {
            // Writes the raw adapter position straight into SelectedIndex.
            Element.SelectedIndex = e.Position;
        }
        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            // Only ItemsSource, PlaceHolder and SelectedValue are handled; other properties
            // changes leave the spinner as it is.
            if (e.PropertyName == BindablePicker.ItemsSourceProperty.PropertyName)
            {
                SetItemSource();
            }
            else if (e.PropertyName == BindablePicker.PlaceHolderProperty.PropertyName)
            {
                SetPlaceHolder();
            }
            else if (e.PropertyName == BindablePicker.SelectedValueProperty.PropertyName)
            {
                SetSelectedValue();
            }
        }

        private void SetSelectedValue()
        {
            // Sets the spinner from SelectedIndex, even though the trigger is a SelectedValue
            // change.
            NativeView.SetSelection(Element.SelectedIndex);
        }

        void SetItemSource()
        {
            // A null ItemsSource leaves the current adapter in place. Otherwise each change builds
            // a fresh adapter over a snapshot of the items' Text values.
            if (Element.ItemsSource != null)
            {
                var adapter = new MaterialSpinnerAdapter(
                    Context,
                    Android.Resource.Layout.SimpleSpinnerItem,
                    Element.ItemsSource.Select(x => x.Text).ToList()
                );
                // Rows in the open dropdown use a different platform layout from the closed
                // spinner.
                adapter.SetDropDownViewResource(Android.Resource.Layout.SimpleSpinnerDropDownItem);
                NativeView.Adapter = adapter;
            }

        }
        void SetTextColor()
        {
            var color = Element.TextColor;
        }
        void SetPlaceHolder()
        {
            // A null and an empty placeholder both end up as an empty label.
            if (!string.IsNullOrEmpty(Element.PlaceHolder))
            {
                NativeView.FloatingLabelText = Element.PlaceHolder;
            }
            else
            {
                NativeView.FloatingLabelText = string.Empty;
            }
        }
        void SetPickerTextColor(Xamarin.Forms.Color pobjColor)
        {
            int lintRed = (int)(pobjColor.R * 255);
            int lintGreen = (int)(pobjColor.G * 255);
            int lintBlue = (int)(pobjColor.B * 255);
            int lintAlpha = (int)(pobjColor.A * 255);
            AColor colorAndroid = new AColor(lintRed, lintGreen, lintBlue, lintAlpha);
        }
        MaterialSpinner InitializeNativeView()
        {
            return FindViewById<MaterialSpinner>(Resource.Id.spinnerProvince);
        }
    }

    /// <summary>
    /// String adapter that restyles the platform row views with the asset font at 24 dp.
    /// </summary>
    public class MaterialSpinnerAdapter : ArrayAdapter<string>
    {
        /// <summary>
        /// Kept so the row builders can reach Assets.
        /// </summary>
        Context context;

        public MaterialSpinnerAdapter(Context context, int resource, System.Collections.Generic.List<string> items) : base(context, resource, items)
        {
            this.context = context;
        }

        public override AView GetView(int position, AView convertView, ViewGroup parent)
        {
            // Loads the typeface again for every row it builds. It relies on the row layout's root
            // being a TextView, since the cast result is used without a null check.
            Typeface face = Typeface.CreateFromAsset(this.context.Assets, "THSarabun.ttf");
            TextView v = base.GetView(position, convertView, parent) as TextView;
            v.SetTypeface(face, TypefaceStyle.Normal);
            // Font padding is turned off only for the closed view, not for dropdown rows.
            v.SetIncludeFontPadding(false);
            v.SetTextSize(Android.Util.ComplexUnitType.Dip, 24f);
            return v;
        }
        public override AView GetDropDownView(int position, AView convertView, ViewGroup parent)
        {
            Typeface face = Typeface.CreateFromAsset(this.context.Assets, "THSarabun.ttf");
            TextView v = base.GetDropDownView(position, convertView, parent) as TextView;
            v.SetTypeface(face, TypefaceStyle.Normal);
            v.SetTextSize(Android.Util.ComplexUnitType.Dip, 24f);
            return v;
        }

    }

}
