/*
 * Adds SliderColor to Slider as a bindable property, so bindings and styles can set it; until
 * something sets it, it reads as Color.Default.
 */
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>A slider whose track and thumb take SliderColor.</summary>
    public class CustomSlider : Slider
    {
        public static readonly BindableProperty SliderColorProperty = BindableProperty.Create(nameof(SliderColor), typeof(Color), typeof(CustomSlider), Color.Default);

        public Color SliderColor
        {
            get { return (Color)GetValue(SliderColorProperty); }
            set { SetValue(SliderColorProperty, value); }
        }
    }
}
