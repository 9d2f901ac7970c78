using Xamarin.Forms;
using XLabs.Forms.Controls;


namespace PRINETOR.Xamarin.Controls
{
	/// <summary>
	/// Placeholder
	/// </summary>
	public class FastImage : Image
	{
		/// <summary>
		/// The image URL property.
		/// </summary>
		public static readonly BindableProperty ImageUrlProperty =
			BindableProperty.Create<FastImage, string>(w => w.ImageUrl, default(string), propertyChanged: default(BindableProperty.BindingPropertyChangedDelegate<string>));

		
		/// <summary>
		/// Gets the image URL.
		/// </summary>
		/// <value>The image URL.</value>
		public string ImageUrl
		{
			// The URL is only stored here; no change handler is registered, so setting it does not
			// change Source.
			get { return (string)GetValue(ImageUrlProperty); }
			set { SetValue(ImageUrlProperty, value); }
		}
	}
}
