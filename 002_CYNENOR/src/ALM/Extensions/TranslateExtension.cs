using System;
using ALM.Helpers;
using Xamarin.Forms;
using Xamarin.Forms.Xaml;

namespace ALM.Extensions
{
    /// <summary>
    /// XAML markup extension that shows a LabelMessage text: {ex:Translate Key}.
    /// </summary>
    [ContentProperty("Text")]
    public class TranslateExtension : IMarkupExtension
    {
        public string Text { get; set; }

        public object ProvideValue(IServiceProvider serviceProvider)
        {
            return new TranslateLabel().Get(Text);
        }
    }
}
