/*
 * Checks the post list as the example program realises it. It expects fifty cells whose previews
 * stay hidden until the simulated fetch fills them, and a recycled cell that follows a new binding
 * context.
 */
using System.Linq;
using System.Threading.Tasks;

using Xamarin.Forms;
using Xunit;

using Prototype.Models;

// The page as the example realises it: the stand-in platform, the Application, the cells.
public class PostListTests
{
    [Fact]
    public async Task PageListsFiftyPostsWhosePreviewsFillAfterTheFetch()
    {
        var cells = Program.Realise(Program.Start());
        Assert.Equal(50, cells.Count);
        // No preview layout is visible before the fetch completes.
        Assert.All(cells, c => Assert.False(Program.PostOf(c)._metaDataView.layout.IsVisible));

        await Program.WaitForFetch(cells);
        Assert.All(cells, c =>
        {
            var preview = Program.PostOf(c)._metaDataView;
            Assert.Equal("THE LINK IS IRRELEVANT", preview.Link);
            Assert.False(preview.noPreviewLink.IsVisible);
            Assert.StartsWith("This is some super cool post title", preview.previewTitle.Text);
            Assert.StartsWith("Some cool description", preview.previewDescription.Text);
            Assert.EndsWith(".jpg", ((UriImageSource)preview.previewIcon.Source).Uri.AbsolutePath);
        });
    }

    [Fact]
    public async Task RecycledCellBoundToAnotherPostShowsThatPost()
    {
        var app = Program.Start();
        Assert.Equal(ListViewCachingStrategy.RecycleElement, Program.ListOf(app).CachingStrategy);
        var cell = Program.Realise(app).First();
        var post = Program.PostOf(cell);

        // Rebinding the same cell is what recycling does; WaitForFetch then waits for the new
        // link's result.
        cell.BindingContext = new PostModel { Link = "https://example.invalid/other" };
        await Program.WaitForFetch(new[] { cell });

        // The cell keeps its PostView, which is updated rather than rebuilt.
        Assert.Same(post, Program.PostOf(cell));
        Assert.Equal("https://example.invalid/other", post._metaDataView.Link);
        Assert.True(post._metaDataView.layout.IsVisible);
    }
}
