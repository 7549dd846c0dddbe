/*
 * Shows posts in a list with recycled cells. On construction it turns on uneven row heights, binds
 * ItemsSource to its own Items collection and uses CustomViewCell as the row template. It then
 * adds fifty posts. Because Items is observable, each Add made after binding reaches the list.
 */
using System.Collections.ObjectModel;

using Prototype.Models;

using Xamarin.Forms;

namespace Prototype.Views
{
    public class CustomCollectionView : ListView
    {
        public ObservableCollection<PostModel> Items { get { return _items; } set { _items = value; } }

        ObservableCollection<PostModel> _items = new ObservableCollection<PostModel>();

        public CustomCollectionView() : base(ListViewCachingStrategy.RecycleElement)
        {
            Setup();
        }

        private void Setup()
        {
            HasUnevenRows = true;

            BindingContext = this;

            ItemsSource = Items;

            ItemTemplate = new DataTemplate(typeof(CustomViewCell));

            this.SetBinding(ItemsSourceProperty, nameof(Items));

            Load();
        }

        private void Load()
        {
            for (var i = 0; i < 50; i++)
            {
                Items.Add(new PostModel {Link = "THE LINK IS IRRELEVANT"});
            }
        }
	}
}
