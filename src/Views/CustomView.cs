/*
 * Wraps one PostView in a stack layout. Update sends a new post to that same PostView, so a reused
 * cell keeps its child views.
 */
using Prototype.Models;

using Xamarin.Forms;

namespace Prototype.Views
{
    public class CustomView : ContentView
    {
        private PostView _postView;

        public CustomView(PostModel post)
        {
            _postView = new PostView(post);
            _postView.Update(post);

            Content = new StackLayout {Children = {_postView}};
        }

        public void Update(PostModel post)
        {
            _postView.Update(post);
        }
    }
}
