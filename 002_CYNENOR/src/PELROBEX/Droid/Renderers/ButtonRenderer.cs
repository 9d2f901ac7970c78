/*
 * Holds two Android button renderers. ButtonRenderer applies asset typefaces, with bold only when
 * FontAttributes equals Bold, and keeps the text size in dp after every change.
 * CalendarButtonRenderer derives from it: it forces the native text to
 * CalendarButton.TextWithoutMeasure, draws the border and fill as a GradientDrawable and adds
 * negative vertical padding on manufacturers listed in App.BrandWithAdditionPadding. Each override
 * calls base first, so the calendar behaviour sits on top of the font handling.
 */
using System;
using Android.Content;
using Android.Graphics;
using Android.Text;
using ALM;
using PELROBEX.Droid.Renderers;
using PELROBEX.Controls;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;

namespace PELROBEX.Droid.Renderers
{
    /// <summary>
    /// Inside this namespace this class hides Xamarin's ButtonRenderer, so other renderers here
    /// that name ButtonRenderer derive from it.
    /// </summary>
    public class ButtonRenderer : Xamarin.Forms.Platform.Android.ButtonRenderer
    {
        private void SetDPFontSize()
        {
            var Ctrl = Control;
            var Elem = Element;
            if (Ctrl != null && Elem != null)
            {
                Ctrl.SetTextSize(Android.Util.ComplexUnitType.Dip, (float)Elem.FontSize);
            }
        }
        protected override void OnElementChanged(ElementChangedEventArgs<Button> e)
        {
            base.OnElementChanged(e);
            Typeface face = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun.ttf");
            Typeface boldFace = Typeface.CreateFromAsset(Forms.Context.Assets, "THSarabun Bold.ttf");
            Control.Typeface = face;

            // A null NewElement, such as on detach, falls through to the regular face. So does any
            // FontAttributes value other than exactly Bold.
            if (e.NewElement != null && e.NewElement.FontAttributes == Xamarin.Forms.FontAttributes.Bold)
                Control.Typeface = boldFace;
            else
                Control.Typeface = face;
            
            SetDPFontSize();
        }

        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            // Reasserts the dp size after every property change, whatever the property.
            SetDPFontSize();
        }
    }

    /// <summary>
    /// Preserve(AllMembers) keeps the Xamarin.Android linker from stripping this class's members.
    /// </summary>
    [Android.Runtime.Preserve(AllMembers = true)]
    public class CalendarButtonRenderer : ButtonRenderer
    {
        private void SetDPFontSize()
        {
            var Ctrl = Control;
            var Elem = Element;
            if (Ctrl != null && Elem != null)
            {
                Ctrl.SetTextSize(Android.Util.ComplexUnitType.Dip, (float)Elem.FontSize);
            }
        }

        int ConvertDpToPx(int dp)
        {
            var metrics = Forms.Context.Resources.DisplayMetrics;
            // For example, -7 dp at an Xdpi of 320 becomes -14 px.
            int px = (int)Math.Round(dp * (metrics.Xdpi / (float)Android.Util.DisplayMetricsDensity.Default));
            return px;
        }
        protected override void OnElementChanged(ElementChangedEventArgs<Button> e)
        {
            base.OnElementChanged(e);
            if (Control == null)
                return;

            // Puts TextWithoutMeasure back whenever the native text differs from it. The equality
            // check stops the assignment from firing this handler over and over. The handler needs
            // Element to be a CalendarButton.
            Control.TextChanged += (sender, a) =>
            {
                var element = Element as CalendarButton;
                if (Control.Text == element.TextWithoutMeasure)
                    return;

                Control.Text = element.TextWithoutMeasure;
            };

            // Build.Manufacturer must match an entry in the list exactly for the negative padding
            // to apply.
            if (App.BrandWithAdditionPadding.Contains(Android.OS.Build.Manufacturer))
            {
                Control.SetPadding(0, ConvertDpToPx(-7), 0, ConvertDpToPx(-7));
            }

            SetDPFontSize();
        }

        protected override void OnElementPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            base.OnElementPropertyChanged(sender, e);
            var element = Element as CalendarButton;
            // A "Renderer" property change applies the text, text colour and background groups
            // together.
            if (e.PropertyName == "TextWithoutMeasure" || e.PropertyName == "Renderer")
            {
                Control.Text = element.TextWithoutMeasure;
            }

            if (e.PropertyName == "TextColor" || e.PropertyName == "Renderer")
            {
                Control.SetTextColor(Element.TextColor.ToAndroid());
            }

            if (e.PropertyName == "BorderWidth" ||  e.PropertyName == "BorderColor" || e.PropertyName == "BackgroundColor" ||  e.PropertyName == "Renderer")
            {
                // The border width is cast to int, so 1.5 becomes 1 px. Padding is zeroed here,
                // and the manufacturer rule below runs afterwards and wins.
                Android.Graphics.Drawables.GradientDrawable gd = new Android.Graphics.Drawables.GradientDrawable();
                gd.SetShape(Android.Graphics.Drawables.ShapeType.Rectangle);
                gd.SetStroke((int)Element.BorderWidth, Element.BorderColor.ToAndroid());
                gd.SetColor((int)Element.BackgroundColor.ToAndroid());
                Control.SetBackground(gd);
                Control.SetPadding(0, 0, 0, 0);
            }

            // Runs on every property change, so the manufacturer padding replaces whatever padding
            // the steps above set.
            if (App.BrandWithAdditionPadding.Contains(Android.OS.Build.Manufacturer))
            {
                Control.SetPadding(0, ConvertDpToPx(-7), 0, ConvertDpToPx(-7));
            }
            SetDPFontSize();
        }
    }

    public static class Calendar { public static void Init() { } }
}
