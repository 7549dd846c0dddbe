/*
 * Draws a time ruler across the bar's width, with one step per TickFrequency from Minimum. Values
 * that are multiples of 5 get a label and a longer line, and multiples of 10 get a longer line
 * still. Multiples of 60 get a larger label. All other values get a short line.
 */
using System;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Prototype.Components.Animator
{
    public class AnimatorBar : TickBar
    {
        protected override void OnRender(DrawingContext dc)
        {
            Brush fillBrush = Fill;
            Pen drawingPen = new Pen(fillBrush, 1);
            FormattedText formattedText = null;
            Size actualSize = new Size(ActualWidth, ActualHeight);

            // The result is the number of steps between the ends. For example, Minimum 0, Maximum
            // 100 and TickFrequency 1 give 101, which the exact division cuts to 100. The loop's
            // inclusive bound then draws values 0 through 100.
            int tickCount = (int)((Maximum - Minimum) / TickFrequency) + 1;
            if ((Maximum - Minimum) % TickFrequency == 0)
                --tickCount;

            // This is the pixels per step. For example, a width of 500 with a range of 100 and
            // TickFrequency 1 places ticks 5 px apart.
            double offset = actualSize.Width * TickFrequency / (Maximum - Minimum);

            // determine the position and draw tick line
            string str = string.Empty;
            for (int i = 0; i <= tickCount; i++)
            {
                // Convert.ToInt32 rounds to the nearest integer rather than truncating, so
                // fractional tick values snap to whole frames before the modulo tests.
                int num = Convert.ToInt32(Minimum + TickFrequency * i);
                if (num % 5 == 0)
                {
                    str = Convert.ToString(num, 10);

                    if (num % 10 == 0)
                    {
                        // Multiples of 60 share the tall line with other multiples of 10, and
                        // differ only in their 14-point label.
                        if (num % 60 == 0)
                        {
                            dc.DrawLine(drawingPen, new Point(offset * i, 34), new Point(offset * i, 50));
                            formattedText = new FormattedText(str, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 14, fillBrush);
                        }
                        else
                        {
                            dc.DrawLine(drawingPen, new Point(offset * i, 34), new Point(offset * i, 50));
                            formattedText = new FormattedText(str, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, fillBrush);
                        }
                    }
                    else
                    {
                        dc.DrawLine(drawingPen, new Point(offset * i, 40), new Point(offset * i, 50));

                        // When more than 40 steps are drawn, labels on odd multiples of 5 are left
                        // empty so the text does not crowd. For example, at 100 steps only 0, 10,
                        // 20 and so on get labels.
                        if (tickCount <= 40)
                        {
                            formattedText = new FormattedText(str, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, fillBrush);
                        }
                        else
                        {
                            formattedText = new FormattedText(string.Empty, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, fillBrush);
                        }
                    }

                    // The label's left edge starts at the tick's x and sits at y=10, above the
                    // lines that begin at y=34 or lower.
                    dc.DrawText(formattedText, new Point(offset * i, 10));
                }
                else
                {
                    // Values not divisible by 5 get the shortest line, from y=46 to 50.
                    dc.DrawLine(drawingPen, new Point(offset * i, 46), new Point(offset * i, 50));
                }

            }
        }
    }
}
