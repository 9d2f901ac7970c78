using System;

namespace PRINETOR.Xamarin.Controls
{
    /// <summary>
    /// What IScrollAwareElement's OnScroll handlers are given.
    /// </summary>
    public class ControlScrollEventArgs : EventArgs
    {
    }
}
