/*
 * Picks TrueObject or FalseObject for a bound bool, and converts back to true only when the value
 * equals TrueObject.
 */
using System;
using System.Globalization;
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Behaviors
{
    public class BooleanToObjectConverter<T> : IValueConverter
    {
        public T FalseObject { get; set; }
        public T TrueObject { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (bool)value ? TrueObject : FalseObject;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            T result = (T)value;
            // Any other value, not only FalseObject, yields false.
            return result.Equals(TrueObject);
        }
    }
}
