/*
 * Wraps the tip window's XAML layout and copies a given title and description into its two named
 * text blocks.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Prototype.Components.TipWindow
{
    public partial class TipWindow : UserControl
    {
        public TipWindow()
        {
            InitializeComponent();
        }

        public void SetTipWindowContent(String title, String description, String image)
        {
            this.title.Text = title;
            this.description.Text = description;
        }
    }
}
