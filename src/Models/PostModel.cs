/*
 * Carries one post's link, which PostView.Update passes to MetaDataView.
 */
namespace Prototype.Models
{
    public class PostModel
    {
        public string Link { get; set; }
    }
}
