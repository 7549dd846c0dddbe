/*
 * Manages the editor toolbar. Select, translate, rotate and scale act as a one-of-four toggle
 * group, and the chosen tool tells MainWindow which scene picture to show. The object-only buttons
 * are switched on or off as a block when an object gains or loses selection.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Prototype.Components.ToolBar
{
    public partial class ToolBar : UserControl
    {
        /// <summary>
        /// The mutually exclusive tools; click_Tool walks this list, so a button left out of it is
        /// never unchecked by another tool's click.
        /// </summary>
        List<ToggleButton> objectTools;

        public ToolBar()
        {
            InitializeComponent();

            objectTools = new List<ToggleButton> { select, translate, rotate, scale };
        }

        public void EnableObjectTools()
        {
            translate.IsEnabled = rotate.IsEnabled = scale.IsEnabled = centeronselection.IsEnabled = movetoorigin.IsEnabled =
            hide.IsEnabled = decimate.IsEnabled = delete.IsEnabled = true;
        }

        public void DisableObjectTools()
        {
            translate.IsEnabled = rotate.IsEnabled = scale.IsEnabled = centeronselection.IsEnabled = movetoorigin.IsEnabled =
            hide.IsEnabled = decimate.IsEnabled = delete.IsEnabled = false;

            // Select itself stays enabled; if another tool was active, the toolbar falls back to
            // select so that no disabled tool remains checked.
            if (select.IsChecked == false)
            {
                select.IsChecked = true;
                translate.IsChecked = false;
                rotate.IsChecked = false;
                scale.IsChecked = false;
            }
        }

        public void click_Tool(object sender, RoutedEventArgs e)
        {
            ToggleButton senderTb = sender as ToggleButton;

            foreach (ToggleButton tb in objectTools)
            {
                if (tb.Equals(senderTb))
                {
                    tb.IsChecked = true;

                    // Each Tag maps to one scene picture, and any other Tag leaves the scene
                    // unchanged; the cast chain expects the toolbar to sit three Grids deep under
                    // MainWindow.
                    switch (tb.Tag.ToString())
                    {
                        case "Select":
                            (((
                                (this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).SetScene("Selected.png");
                            break;
                        case "Translate":
                            (((
                                (this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).SetScene("Translation.png");
                            break;
                        case "Rotate":
                            (((
                                (this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).SetScene("Rotation.png");
                            break;
                        case "Scale":
                            (((
                                (this.Parent as Grid).Parent as Grid).Parent as Grid).Parent as MainWindow).SetScene("Scale.png");
                            break;
                    }
                }
                else
                    tb.IsChecked = false;
            }
        }

        private void click_ShowHistoryContext(object sender, RoutedEventArgs e)
        {
            (sender as Button).ContextMenu.IsOpen = true;
        }
    }
}
