/*
 * Application whose main page is a new MainPage, set on creation.
 */
using Xamarin.Forms;

using Prototype.Pages;

namespace Prototype
{
    public class FormsApp : Application
    {
        public FormsApp()
        {
            MainPage = new MainPage();
        }
    }
}
