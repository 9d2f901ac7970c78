// Stand-in for XLabs.Forms.Mvvm (XLabs is not served): the view model base that pages tell when they
// appear and disappear, and ViewFactory, which makes a page together with its view model.
using System;
using Xamarin.Forms;

namespace XLabs.Forms.Mvvm
{
    public class ViewModel
    {
        public virtual void OnViewAppearing()
        {
        }

        public virtual void OnViewDisappearing()
        {
        }
    }

    public static class ViewFactory
    {
        /// <summary>
        /// Makes the page and its view model, lets the initialiser set them up, then binds the page
        /// to the view model.
        /// </summary>
        public static Page CreatePage<TViewModel, TPage>(Action<TViewModel, TPage> initialiser = null)
            where TViewModel : class, new()
            where TPage : Page, new()
        {
            var page = new TPage();
            var viewModel = new TViewModel();
            initialiser?.Invoke(viewModel, page);
            page.BindingContext = viewModel;
            return page;
        }
    }
}
