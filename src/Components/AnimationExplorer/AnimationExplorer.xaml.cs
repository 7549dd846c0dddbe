/*
 * A user control whose add-track click is passed on to the timeline owned by the enclosing
 * MainWindow. It keeps no track state of its own.
 */
using System.Windows;
using System.Windows.Interop;

namespace Prototype.Components.AnimationExplorer
{
    /// <summary>
    /// AnimationExplorer.xaml에 대한 상호 작용 논리
    /// </summary>
    public partial class AnimationExplorer : System.Windows.Controls.UserControl
    {
        Timeline.Timeline timeline;

        public AnimationExplorer()
        {
            InitializeComponent();
           
        }

        private void click_AddTrack(object sender, RoutedEventArgs e)
        {
            // The control must sit in exactly three nested Grids directly under MainWindow, or a
            // cast yields null.
            timeline = (((((this.Parent as System.Windows.Controls.Grid).Parent as System.Windows.Controls.Grid).Parent as System.Windows.Controls.Grid).Parent as MainWindow).timelineXaml);
            timeline.click_AddTrack(sender, e);
        }
    }
}
