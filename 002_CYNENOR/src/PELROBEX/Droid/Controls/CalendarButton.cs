using Xamarin.Forms;

namespace PELROBEX.Controls
{
    /// <summary>A calendar day button; its renderer shows TextWithoutMeasure as the native text.</summary>
    public class CalendarButton : Button
    {
        public static readonly BindableProperty TextWithoutMeasureProperty = BindableProperty.Create(nameof(TextWithoutMeasure), typeof(string), typeof(CalendarButton));

        public string TextWithoutMeasure
        {
            get { return (string)GetValue(TextWithoutMeasureProperty); }
            set { SetValue(TextWithoutMeasureProperty, value); }
        }
    }
}
