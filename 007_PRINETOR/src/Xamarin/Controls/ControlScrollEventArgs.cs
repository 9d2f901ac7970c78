using System;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>
    /// Carries what IScrollAwareElement.RaiseOnScroll is given to its OnScroll handlers.
    /// </summary>
    public class ControlScrollEventArgs : EventArgs
    {
        public ControlScrollEventArgs(float delta, float currentY)
        {
            Delta = delta;
            CurrentY = currentY;
        }

        public float Delta { get; private set; }
        public float CurrentY { get; private set; }
    }
}
