using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls.Primitives;

namespace Prototype.Components.Animator
{
    /// <summary>
    /// Background of the keyframe view: a line at every frame that is a multiple of 5, the 1.0 pen
    /// on multiples of 10. StartOffset is Minimum less the animation's start, and Duration its
    /// length; a negative TrimmStart or TrimmEnd marks frames cut from that end, which are shaded
    /// Khaki.
    /// </summary>
    public class KeyframeEditor : TickBar
    {
        public int StartOffset = 0;
        public int Duration = 20;
        public int TrimmStart = 0;
        public int TrimmEnd = 0;

        protected override void OnRender(DrawingContext dc)
        {
            Pen majorTickPen = new Pen(Brushes.Gray, 1.0);
            Pen minorTickPen = new Pen(Brushes.Gray, 0.5);
            Brush trimmingBrush = new SolidColorBrush(Colors.Khaki);

            // Pixels per frame, e.g. width 400 over a range of 20 gives 20.
            double offset = ActualWidth / (Maximum - Minimum);

            // Cut frames, measured from the start, drawn first so the lines stay above them.
            if (TrimmStart < 0)
                dc.DrawRectangle(trimmingBrush, null, new Rect(new Point(offset * (TrimmStart - StartOffset), 0), new Point(offset * -StartOffset, ActualHeight)));
            if (TrimmEnd < 0)
                dc.DrawRectangle(trimmingBrush, null, new Rect(new Point(offset * (Duration - StartOffset), 0), new Point(offset * (Duration - TrimmEnd - StartOffset), ActualHeight)));

            for (int frame = (int)Math.Ceiling(Minimum); frame <= Maximum; frame++)
            {
                if (frame % 5 == 0)
                {
                    double x = offset * (frame - Minimum);
                    dc.DrawLine(frame % 10 == 0 ? majorTickPen : minorTickPen, new Point(x, 0), new Point(x, ActualHeight));
                }
            }
        }
    }
}
