/*
 * Holds the title, description and icon URL that a link preview shows.
 */
namespace Prototype.Models
{
    public class MetaDataModel
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public string Icon { get; set; }
    }
}
