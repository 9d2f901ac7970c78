using System.ComponentModel;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>
    /// Base of the bindable DTOs: a setter calls OnPropertyChanged with its property's name.
    /// </summary>
    public class ObservableProperty : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
