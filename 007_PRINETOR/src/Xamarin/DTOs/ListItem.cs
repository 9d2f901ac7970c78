/*
 * Plain data holder for a value, its display text, extra info and a selected flag.
 */
namespace PRINETOR.Xamarin.DTOs
{
    public class ListItem
    {
        public string Value { get; set; }
        public string Text { get; set; }
        public string AdditionalInfo { get; set; }
        public bool Selected { get; set; }
    }
}
