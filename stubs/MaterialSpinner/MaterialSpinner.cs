// Stand-in for the material spinner widget (FR.Ganfra.Materialspinner; not served): a Spinner with a
// floating label, inflated from the app's layouts.
using Android.Content;

namespace FR.Ganfra.Materialspinner
{
    public class MaterialSpinner : Android.Widget.Spinner
    {
        public MaterialSpinner(Context context) : base(context) { }
        public string FloatingLabelText { get; set; }
    }
}
