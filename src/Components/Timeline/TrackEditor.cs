/*
 * Draws vertical frame markers across a TickBar from Minimum to Maximum at TickFrequency spacing,
 * using a full-width pen for every tenth frame and a half-width pen for every fifth.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls.Primitives;

namespace Prototype.Components.Timeline
{
    public class TrackEditor : TickBar
    {
        protected override void OnRender(DrawingContext dc)
        {
            Brush fillBrush = Fill;
            Pen majorTickPen = new Pen(fillBrush, 1.0);
            Pen minorTickPen = new Pen(fillBrush, 0.5);

            Size size = new Size(ActualWidth, ActualHeight);

            // With Minimum 0, Maximum 100 and TickFrequency 1 this gives 101, the exact division
            // drops it to 100, and the inclusive loop then visits positions 0 to 100.
            int tickCount = (int)((Maximum - Minimum) / TickFrequency) + 1;
            if ((Maximum - Minimum) % TickFrequency == 0)
            {
                tickCount--;
            }

            double offset = size.Width * TickFrequency / (Maximum - Minimum);

            for (int i = 0; i <= tickCount; i++)
            {
                int frame = Convert.ToInt32(Minimum + (TickFrequency * i));
                if (frame % 5 == 0)
                {
                    if (frame % 10 == 0)
                        dc.DrawLine(majorTickPen, new Point(offset * i, 250), new Point(offset * i, 0));
                    else
                        dc.DrawLine(minorTickPen, new Point(offset * i, 250), new Point(offset * i, 0));
                }
            }
        }
    }
}
