/*
 * Loads the top menu's XAML layout and adds no code of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace Prototype.Components.TopMenu
{
    public partial class TopMenu : UserControl
    {
        public TopMenu()
        {
            InitializeComponent();
        }
    }
}
