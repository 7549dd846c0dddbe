/*
 * A WPF user control that shows the scene as a tree with Model and Animation filter toggles.
 * SelectItem and UnselectItem let outside code drive the tree's selection. Clicking a tree item
 * passes the first word of its header up to MainWindow.SelectObject. click_filter recomputes which
 * branches are visible from the current Model and Animation toggle states.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Prototype.Components.SceneExplorer
{
    /// <summary>
    /// Interaction logic for SceneExplorer.xaml
    /// </summary>
    public partial class SceneExplorer : UserControl
    {
        private List<ToggleButton> filters;

        public SceneExplorer()
        {
            InitializeComponent();
            // The named toggles exist only after InitializeComponent, so the list must be built
            // after that call.
            filters = new List<ToggleButton>() { Animation, Model, Marker, Label };
        }

        /// <summary>
        /// Only "Cube" and "Sphere" are matched, and any other name leaves the tree unchanged. The
        /// parent nodes are expanded before the item is selected so the selected item can be seen.
        /// </summary>
        public void SelectItem(string selectedObject) {
            switch (selectedObject) {
                case "Cube":
                    explorer_model.IsExpanded = true;
                    explorer_object.IsExpanded = true;
                    explorer_item.IsSelected = true;
                    break;
                case "Sphere":
                    explorer_model.IsExpanded = true;
                    explorer_object2.IsExpanded = true;
                    explorer_item2.IsSelected = true;
                    break;
                default:
                    break;
            }
        }

        public void UnselectItem() {
            // Selection is cleared only while explorer_model is expanded. If it is collapsed, the
            // items keep their selection.
            if (explorer_model.IsExpanded) {
                explorer_item.IsSelected = false;
                explorer_item2.IsSelected = false;
            }
        }

        private void click_Item(object sender, RoutedEventArgs e) {
            // A header such as "Cube 1" passes "Cube". The cast chain expects this control to sit
            // inside three nested Grids within MainWindow.
            TreeViewItem item = sender as TreeViewItem;
            ((((Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).SelectObject(item.Header.ToString().Split(' ')[0]);
        }

        private void click_filter(object sender, RoutedEventArgs e) {
            ToggleButton item = sender as ToggleButton;
            switch(item.Name) {
                case "Model":
                    // Casting the nullable IsChecked to bool assumes the toggle is never in the
                    // null third state.
                    if ((bool)item.IsChecked) {
                        explorer.Visibility = Visibility.Visible;
                        explorer_object2.Visibility = Visibility.Visible;
                    } else {
                        // With Model off, the tree stays visible while Animation is on, and only
                        // explorer_object2 is hidden.
                        if ((bool)Animation.IsChecked) {
                            explorer.Visibility = Visibility.Visible;
                            explorer_object2.Visibility = Visibility.Collapsed;
                        } else {
                            explorer.Visibility = Visibility.Collapsed;
                        }
                    }
                    break;
                case "Animation":
                    // Animation counts as active only while animationlabel is visible.
                    if ((bool)item.IsChecked && animationlabel.Visibility.Equals(Visibility.Visible)) {
                        if ((bool)Model.IsChecked) {
                            explorer.Visibility = Visibility.Visible;
                            explorer_object.Visibility = Visibility.Visible;
                            explorer_object2.Visibility = Visibility.Visible;
                        } else {
                            explorer.Visibility = Visibility.Visible;
                            explorer_object.Visibility = Visibility.Visible;
                            explorer_object2.Visibility = Visibility.Collapsed;
                        }
                    } else {
                        if ((bool)Model.IsChecked) {
                            explorer.Visibility = Visibility.Visible;
                            explorer_object.Visibility = Visibility.Collapsed;
                        } else {
                            explorer.Visibility = Visibility.Collapsed;
                        }
                    }
                    break;
                default:
                    // Because && binds tighter than ||, the tree shows when Model is on, or when
                    // Animation is on and its label is visible.
                    if ((bool)Animation.IsChecked && animationlabel.Visibility.Equals(Visibility.Visible) || (bool)Model.IsChecked) {
                        explorer.Visibility = Visibility.Visible;
                    } else {
                        explorer.Visibility = Visibility.Collapsed;
                    }
                    break;
            }
        } 
    }
}
