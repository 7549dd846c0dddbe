/*
 * Lays out one post card in a relative layout. Sample labels for owner, time, content, comments
 * and likes surround a MetaDataView placed between the content and the footer. Each element is
 * positioned by a constraint on the one above it, so the card grows downward from owner to content
 * to preview. The constructor builds everything once. Update only hands the post's link to the
 * MetaDataView and leaves the labels unchanged.
 */
using System;

using Xamarin.Forms;

using Prototype.Models;

namespace Prototype.Views
{
    public class PostView : ContentView
    {
        public Label _owner;
        public Label _created;
        public Label _content;
        public Label _comments;
        public Label _score;

        public MetaDataView _metaDataView;

        RelativeLayout layout;
        PostModel _post;

        public PostView(PostModel post)
        {
            _post = post;

            Content = GetPostSummary();
        }

        private void SetupProperties()
        {
            _owner = new Label { Text = "Test User"};

            // The timestamp is taken when the view is built and formatted as day/month/year with
            // 24-hour time.
            _created = new Label { Text = DateTime.Now.ToString("dd/MM/yyyy HH:mm"), FontSize = 12};

            _content = new Label { Text = "Post content, not very relevant", TextColor = Color.Black, FontSize = 17, Margin = new Thickness(0, 7)};

            _comments = new Label { Text = "15 comments", FontSize = 14};

            _score = new Label { Text = "16 likes", FontSize = 14};

            _metaDataView = new MetaDataView();
        }

        private RelativeLayout GetPostSummary()
        {
            SetupProperties();

            layout = new RelativeLayout
            {
                BackgroundColor = Color.White,
                Margin = new Thickness(0, 10, 0, 0),
                HorizontalOptions = LayoutOptions.Fill
            };
       
            // On each layout pass the owner label is given a requested width of the layout width
            // minus 135, for example 300 for a card 435 wide. The request is set only when the
            // label's current width differs.
            layout.LayoutChanged += (s, e) =>
            {
                var newWidth = layout.Width - 55 - 80;
                
                if (_owner.Width != newWidth) _owner.WidthRequest = newWidth;
            };

            layout.Children.Add(_owner,
                Constraint.Constant(10),
                Constraint.Constant(10));

            layout.Children.Add(_created,
                Constraint.Constant(10),
                Constraint.RelativeToView(_owner, (parent, sibling) => { return sibling.Y + sibling.Height + 5; }));

            // Content sits 10 below the time label, or at the time label's own top if that label
            // is hidden.
            layout.Children.Add(_content,
                Constraint.Constant(10),
                Constraint.RelativeToView(_created, (parent, sibling) => { return sibling.IsVisible ? (sibling.Y + sibling.Height + 10) : (sibling.Y); }),
                Constraint.RelativeToParent((parent) => { return parent.Width - 20; }));

            // The preview gets height 130 when its box is shown and 40 otherwise. Before metadata
            // arrives, both inner parts are hidden, yet the slot is still 40. If the whole view is
            // hidden, the height is 0.
            layout.Children.Add(_metaDataView,
                Constraint.Constant(0),
                Constraint.RelativeToView(_content, (parent, sibling) => { return sibling.Y + sibling.Height + 10; }),
                Constraint.RelativeToParent((parent) => { return parent.Width; }),
                Constraint.RelativeToParent((parent) => { return _metaDataView.IsVisible ? (_metaDataView.layout.IsVisible ? 130 : 40 ): (0); }));
            
            // Comments sit 15 below the preview's bottom, or 15 below its top when the preview is
            // hidden.
            layout.Children.Add(_comments,
                Constraint.Constant(10),
                Constraint.RelativeToView(_metaDataView, (parent, sibling) => { return sibling.Y + (sibling.IsVisible ? (sibling.Height + 15) : (15)); }));

            // Likes are right-aligned with a 20 margin, using their own measured width, on the
            // line just below the preview.
            layout.Children.Add(_score, 
                Constraint.RelativeToParent((parent) => { return parent.Width - _score.Width - 20; }), 
                Constraint.RelativeToView(_metaDataView, (parent, sibling) => { return sibling.Y + (sibling.IsVisible ? (sibling.Height) : (0)); }));

            return layout;
        }

        /// <summary>
        /// The stored post is replaced. Only its link is used, and it starts a new metadata load in
        /// the existing preview view.
        /// </summary>
        public void Update(PostModel post)
        {
            _post = post;
            _metaDataView.Update(_post.Link);
        }
    }
}
