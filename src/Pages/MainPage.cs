/*
 * Builds the start page: a stack layout that fills the page and holds only a CustomCollectionView,
 * which fills itself with fifty posts while it is being constructed.
 */
using Prototype.Views;

using Xamarin.Forms;

namespace Prototype.Pages
{
    public class MainPage : ContentPage
    {
        public MainPage()
        {
            var layout = new StackLayout
            {
                HorizontalOptions = LayoutOptions.FillAndExpand,
                VerticalOptions = LayoutOptions.FillAndExpand,
                Children =
                {
                    new CustomCollectionView()
                }
            };

            Content = layout;
        }
    }
}
