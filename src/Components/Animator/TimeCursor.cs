/*
 * Draws the playhead for the current frame, which is read from the last entry of Ticks. A thick
 * marker sits above the bar and a thin line runs down through the tracks at the matching step. If
 * the frame lies before Minimum or past Maximum, a red arrow at the left or right edge points
 * toward it instead.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Prototype.Components.Animator
{
    public class TimeCursor : TickBar
    {
        protected override void OnRender(DrawingContext dc)
        {
            Brush fillBrush = Fill;
            Pen redPen = new Pen(fillBrush, 5);
            Pen focusPen = new Pen(fillBrush, 1);
            Size actualSize = new Size(ActualWidth, ActualHeight);

            // The step count is computed the same way as in AnimatorBar, so cursor positions line
            // up with the ruler's ticks.
            int tickCount = (int)((Maximum - Minimum) / TickFrequency) + 1;
            if ((Maximum - Minimum) % TickFrequency == 0)
                --tickCount;

            double offset = actualSize.Width * TickFrequency / (Maximum - Minimum);

            // Ticks must be non-empty. The value is the frame's distance from Minimum, and it is
            // negative when the frame is before the range.
            double currentTickValue = Ticks[Ticks.Count - 1] - Minimum;

            for (int i = 0; i <= tickCount; i++)
            {

                // The cursor is drawn on the step whose frame offset equals that of the current frame.
                if (i * TickFrequency == currentTickValue)
                {
                    // The marker spans y -40 to -30, above the control's top edge, at the same
                    // height as the edge arrows.
                    dc.DrawLine(redPen, new Point(offset * i, -40), new Point(offset * i, -30));
                    dc.DrawLine(focusPen, new Point(offset * i, 5), new Point(offset * i, 200));
                }
            }

            // A frame off the left end matches no step in the loop, so only this left-pointing
            // arrow at x 0 to 5 is drawn.
            if (currentTickValue < 0)
            {
                // 화살표 그리기
                Point startPoint = new Point(0, -35);
                LineSegment lineSegment1 = new LineSegment(new Point(5, -40), true);
                LineSegment lineSegment2 = new LineSegment(new Point(5, -30), true);
                PathFigure pathFigure = new PathFigure(startPoint, new[] { lineSegment1, lineSegment2 }, true);
                PathGeometry arrowGeometry = new PathGeometry(new[] { pathFigure });

                dc.DrawGeometry(Brushes.Red, null, arrowGeometry);

            }
            else if (currentTickValue > (Maximum - Minimum))
            {
                // 화살표 그리기
                Point startPoint = new Point(525, -35);
                LineSegment lineSegment1 = new LineSegment(new Point(520, -40), true);
                LineSegment lineSegment2 = new LineSegment(new Point(520, -30), true);
                PathFigure pathFigure = new PathFigure(startPoint, new[] { lineSegment1, lineSegment2 }, true);
                PathGeometry arrowGeometry = new PathGeometry(new[] { pathFigure });

                dc.DrawGeometry(Brushes.Red, null, arrowGeometry);
            }

        }
    }
}
