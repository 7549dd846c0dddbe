/*
 * Renders a preview for one link. Update stores the link, awaits metadata from Api.Reference, then
 * shows either the plain link text or a gray box with icon, title and description. Setup builds
 * both parts once and hides them. The box's relative constraints read previewIcon.IsVisible, so
 * hiding the icon moves the text left and widens it. Update is async void, so callers carry on
 * before the preview appears. Each call overwrites the same labels.
 */
using System.Net;
using System.Threading.Tasks;

using Xamarin.Forms;

using Prototype.Models;

namespace Prototype.Views
{
    public class MetaDataView : ContentView
    {
        public Label noPreviewLink;
        public RelativeLayout layout;
        public Image previewIcon;
        public Label previewTitle;
        public Label previewDescription;

        public string Link { get; set; }

        public MetaDataView()
        {
            Setup();
        }

        public MetaDataView(string link) : this()
        {
            Update(link);
        }

        private void Setup()
        {
            noPreviewLink = new Label
            {
                VerticalOptions = LayoutOptions.Center,
                TextColor = Color.Blue,
                Margin = new Thickness(5),
                FontSize = 16,
                LineBreakMode = LineBreakMode.TailTruncation,
                IsVisible = false,
            };

            layout = new RelativeLayout
            {
                BackgroundColor = Color.FromHex("#f7f7f7"),
                Margin = new Thickness(0, 10),
                HorizontalOptions = LayoutOptions.Fill,
                IsVisible = false,
            };

            previewIcon = new Image { Aspect = Aspect.AspectFill };

            previewTitle = new Label { FontSize = 14, LineBreakMode = LineBreakMode.TailTruncation };

            previewDescription = new Label { FontSize = 12, LineBreakMode = LineBreakMode.TailTruncation };

            // While visible, the icon is a fixed 110 by 110 square at the top left; when hidden it
            // collapses to 0 by 0.
            layout.Children.Add(previewIcon,
                Constraint.Constant(0),
                Constraint.Constant(0),
                Constraint.RelativeToParent((parent) => { return previewIcon.IsVisible ? (110) : (0); }),
                Constraint.RelativeToParent((parent) => { return previewIcon.IsVisible ? (110) : (0); }));

            // The title starts 5 past the icon's right edge when the icon shows, otherwise at 10.
            // Its width is the parent width minus 125 or minus 20. For a box 400 wide, that gives
            // width 275 starting at x 115 with an icon, and width 380 starting at x 10 without
            // one.
            layout.Children.Add(previewTitle,
                Constraint.RelativeToView(previewIcon, (parent, sibling) => { return sibling.IsVisible ? (sibling.Width + 5) : (10); }),
                Constraint.Constant(10),
                Constraint.RelativeToView(previewIcon, (parent, sibling) => { return parent.Width - (sibling.IsVisible ? 125 : 20); }));

            // The description stays in the title's column, 10 below the title's bottom, and uses
            // the same width rule.
            layout.Children.Add(previewDescription,
                Constraint.RelativeToView(previewTitle, (parent, sibling) => { return sibling.X; }),
                Constraint.RelativeToView(previewTitle, (parent, sibling) => { return sibling.Y + sibling.Height + 10; }),
                Constraint.RelativeToView(previewIcon, (parent, sibling) => { return parent.Width - (sibling.IsVisible ? 125 : 20); }));

            var content = new StackLayout
            {
                Children = { noPreviewLink, layout }
            };

            Content = content;
        }

        public async void Update(string link)
        {
            Link = link;

            var metaData = await GetMetaData();

            // Null metadata, or metadata whose three fields are all blank, falls back to showing
            // the raw link text instead of the box.
            if (metaData == null || (string.IsNullOrWhiteSpace(metaData.Title) && string.IsNullOrWhiteSpace(metaData.Description) && string.IsNullOrWhiteSpace(metaData.Icon)))
            {
                noPreviewLink.Text = Link;
                noPreviewLink.IsVisible = true;
                layout.IsVisible = false;
            } else
            {
                previewTitle.Text = metaData.Title;
                previewDescription.Text = metaData.Description;

                // A blank icon hides only the image. Title and description still show, and the
                // title constraint then starts them at x 10.
                if (string.IsNullOrWhiteSpace(metaData.Icon))
                {
                    previewIcon.IsVisible = false;
                } else
                {
                    // The icon URL is HTML-decoded first, because the value may contain entities
                    // such as &amp;.
                    previewIcon.Source = WebUtility.HtmlDecode(metaData.Icon);
                    previewIcon.IsVisible = true;
                }
                
                layout.IsVisible = true;
                noPreviewLink.IsVisible = false;
            }

        }

        private async Task<MetaDataModel> GetMetaData()
        {
            return await Api.Reference.GetMetaData();
        }
    }
}
