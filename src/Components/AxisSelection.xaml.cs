using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;

namespace Prototype.Components
{
    /// <summary>
    /// Interaction logic for AxisSelection.xaml
    /// </summary>
    public partial class AxisSelection : Window
    {
        List<ToggleButton> axisOptions;

        public AxisSelection()
        {
            InitializeComponent();
            // Built after InitializeComponent so the named buttons exist; these three are the only
            // buttons kept mutually exclusive.
            axisOptions = new List<ToggleButton> { xaxis, yaxis, zaxis };
        }

        // Event Handler, also handles de/-selection of subentries
        private void click_TargetAxis(object sender, RoutedEventArgs e)
        {
            // A sender that is not a ToggleButton yields null, so every axis ends unchecked.
            ToggleButton button = sender as ToggleButton;

            // Uncheck Target axis Buttons
            foreach (ToggleButton b in axisOptions)
            {
                // Check the button clicked on
                if (b.Equals(button))
                {
                    // A ToggleButton flips its own state before Click runs, so this keeps a
                    // re-clicked axis checked.
                    b.IsChecked = true;
                    continue;
                }

                b.IsChecked = false;
            }
        }
    }
}
