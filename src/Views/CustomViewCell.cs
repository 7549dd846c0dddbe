/*
 * Builds a CustomView for the first post bound to the cell. On later bindings, as the recycling
 * list reuses the cell, it passes the new post to that existing view. A null context is skipped.
 */
using Prototype.Models;

using Xamarin.Forms;

namespace Prototype.Views
{
    public class CustomViewCell : ViewCell
    {
        public CustomViewCell() {}
        
        protected override void OnBindingContextChanged()
        {
            base.OnBindingContextChanged();

            if (BindingContext != null)
            {
                var post = BindingContext as PostModel;

                if (View == null) View = new CustomView(post);
                else
                {
                    var view = View as CustomView;
                    view.Update(post);
                }
            }
        }
    }
}
