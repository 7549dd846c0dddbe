/*
 * Draws one keyframe marker as a dot. A thick black ring is drawn first and a thinner ring in the
 * Fill brush over it. The dot sits at the frame taken from the last entry of Ticks, on a vertical
 * row chosen by KeyOrder.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Prototype.Components.Animator
{
    public class KeyframePoint : TickBar
    {
        public int Offset = 10;
        public int KeyOrder;

        protected override void OnRender(DrawingContext dc) // tick bar가 그려질 때 호출
        {
            Brush fillBrush = Fill;
            Brush rimBrush = new SolidColorBrush(Colors.Black);
            Pen rimPen = new Pen(rimBrush, 8);
            Pen drawingPen = new Pen(fillBrush, 6);
            Size actualSize = new Size(ActualWidth, ActualHeight);

            // Pixels per frame, as tickIndex below counts frames.
            double offset = actualSize.Width / (Maximum - Minimum);

            // determine the position and draw point
            double currentTickValue = Ticks[Ticks.Count - 1]; // end역할
            // Ticks must hold at least one value. The frame is taken relative to Minimum and
            // truncated to a whole index.
            int tickIndex = (int)(currentTickValue - Minimum);

            // Rows are 25 px apart, starting at Offset. For example, KeyOrder 2 with the default
            // Offset of 10 puts the dot at y=60.
            dc.DrawEllipse(null, rimPen, new Point(offset * tickIndex, Offset + KeyOrder * 25), 1, 1);
            dc.DrawEllipse(null, drawingPen, new Point(offset * tickIndex, Offset + KeyOrder * 25), 1, 1);
        }
    }
}
