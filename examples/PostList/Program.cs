// Does the platform's part for the post list: installs the stand-in platform, creates the
// Application, realises the list's cells as a renderer would, waits out the simulated fetch and
// prints each post.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;

using Xamarin.Forms;
using Xamarin.Forms.Internals;

using Prototype;
using Prototype.Views;

public static class Program
{
    public static FormsApp Start()
    {
        Device.PlatformServices = new FormsPlatform.PlatformServices();
        DependencyService.Register<ISystemResourcesProvider, FormsPlatform.SystemResourcesProvider>();
        return new FormsApp();
    }

    /// <summary>Each call of TemplatedItems[i] makes a new cell, so each is made once and kept.</summary>
    public static List<ViewCell> Realise(FormsApp app)
    {
        var list = ListOf(app);
        return Enumerable.Range(0, list.Items.Count).Select(i => (ViewCell)list.TemplatedItems[i]).ToList();
    }

    public static CustomCollectionView ListOf(FormsApp app) => (CustomCollectionView)((StackLayout)((ContentPage)app.MainPage).Content).Children[0];

    public static PostView PostOf(ViewCell cell) => (PostView)((StackLayout)((CustomView)cell.View).Content).Children[0];

    /// <summary>Waits until every cell shows a preview or its plain link, at most 30 seconds.</summary>
    public static async Task WaitForFetch(IEnumerable<ViewCell> cells)
    {
        var clock = Stopwatch.StartNew();
        while (!cells.All(c => PostOf(c)._metaDataView.layout.IsVisible || PostOf(c)._metaDataView.noPreviewLink.IsVisible))
        {
            if (clock.Elapsed > TimeSpan.FromSeconds(30)) throw new TimeoutException("The previews did not come.");
            await Task.Delay(100);
        }
    }

    public static async Task Main()
    {
        var cells = Realise(Start());
        await WaitForFetch(cells);
        for (var i = 0; i < cells.Count; i++)
        {
            var post = PostOf(cells[i]);
            var preview = post._metaDataView;
            Console.WriteLine($"Post {i + 1}: {post._owner.Text}, {post._created.Text}");
            Console.WriteLine($"  {post._content.Text}");
            Console.WriteLine($"  {post._comments.Text}, {post._score.Text}");
            if (preview.layout.IsVisible)
            {
                Console.WriteLine($"  Preview: {preview.previewTitle.Text}");
                Console.WriteLine($"  {preview.previewDescription.Text}");
                if (preview.previewIcon.IsVisible)
                    Console.WriteLine($"  Icon: {((UriImageSource)preview.previewIcon.Source).Uri}");
            }
            else
                Console.WriteLine($"  Link: {preview.noPreviewLink.Text}");
        }
    }
}
