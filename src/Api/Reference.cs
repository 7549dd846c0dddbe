/*
 * Supplies link-preview metadata to the views. GetMetaData waits five seconds, then returns a
 * newly built MetaDataModel with a fixed title, description and icon URL. Every caller therefore
 * gets the same non-empty preview after the delay. MetaDataView awaits this data each time its
 * Update runs.
 */
using System.Threading.Tasks;

using Prototype.Models;

namespace Prototype.Api
{
    public static class Reference
    {
        public static async Task<MetaDataModel> GetMetaData()
        {
            // Simulate remote connection
            await Task.Delay(5000);

            return new MetaDataModel
            {
                Title = "This is some super cool post title. This is some super cool post title. This is some super cool post title",
                Description = "Some cool description for the super cool post, it's a bit longer and so should wrap quite nicely i'm hoping, but you never really know with this stuff. Some cool description for the super cool post, it's a bit longer and so should wrap quite nicely i'm hoping, but you never really know with this stuff. Some cool description for the super cool post, it's a bit longer and so should wrap quite nicely i'm hoping, but you never really know with this stuff",
                Icon = "https://s-media-cache-ak0.pinimg.com/736x/e7/49/b0/e749b0e34b0bcf6cf987730bdce166d0.jpg"
            };
        }
    }
}
