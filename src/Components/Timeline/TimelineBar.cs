/*
 * Draws a horizontal ruler: the Minimum to Maximum range is cut into TickFrequency steps spread
 * evenly over ActualWidth. Each step gets a vertical tick in the Fill brush ending at y 50. Tick
 * length and label size depend on whether the step value divides by 5, 10 or 60, and labels start
 * at the tick's x at y 10.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Globalization;

namespace Prototype.Components.Timeline
{
    public class TimelineBar : TickBar
    {
        protected override void OnRender(DrawingContext dc)
        {
            Brush _fillBrush = Fill;
            Pen _pen = new Pen(_fillBrush, 1);
            FormattedText _formattedText = null;
            var _actualSize = new Size(ActualWidth, ActualHeight);
            // Range 0..60 with frequency 1 gives 61, then 60 because the range divides evenly; the
            // loop below runs i from 0 to 60, drawing 61 ticks.
            int _tickCount = (int)((Maximum - Minimum) / TickFrequency) + 1;
            //若最后一项不满一个区间时，总数即为理论值
            if((Maximum - Minimum) % TickFrequency == 0)
            {
                _tickCount--;
            }
            //区间数等份平分整个控件区域，平均值量纲为1
            double _offset = _actualSize.Width * TickFrequency / ((Maximum - Minimum));
            string _label = string.Empty;
            for (int i = 0; i <= _tickCount; i++)//Minimum起始值
            {
                // Convert.ToInt32 rounds to the nearest integer, and every divisibility test below
                // uses this rounded value.
                int _tickValue = System.Convert.ToInt32(Minimum + TickFrequency * i);
                if(_tickValue % 5 == 0)
                {
                    _label = System.Convert.ToString(_tickValue, 10);
                    if(_tickValue % 10 == 0)
                    {
                        if(_tickValue % 60 ==0)
                        {
                            dc.DrawLine(_pen, new Point(_offset * i, 34), new Point(_offset * i, 50));
                            _formattedText = new FormattedText(_label, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 14, _fillBrush);
                        }
                        else
                        {
                            dc.DrawLine(_pen, new Point(_offset * i, 34), new Point(_offset * i, 50));
                            _formattedText = new FormattedText(_label, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, _fillBrush);
                        }
                    }
                    else
                    {
                        dc.DrawLine(_pen, new Point(_offset * i, 40), new Point(_offset * i, 50));
                        // Multiples of 5 that are not multiples of 10 get text only when there are
                        // at most 40 steps; otherwise an empty label is drawn.
                        if(_tickCount <= 40)
                        {
                            _formattedText = new FormattedText(_label, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, _fillBrush);//根据像素计算区间数量，区间数量几乎是标尺刻度文字与刻度的一一对应关系
                        }
                        else
                        {
                            _formattedText = new FormattedText(string.Empty, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 8, _fillBrush);//根据像素计算区间数量，区间数量几乎是标尺刻度文字与刻度的一一对应关系
                        }
                    }
                    //画逻辑时间文字
                    dc.DrawText(_formattedText, new Point((_offset * i), 10));
                }
                else
                {
                    // Ticks that are not multiples of 5 are the shortest, 4 pixels, and carry no
                    // label.
                    dc.DrawLine(_pen, new Point(_offset * i, 46), new Point(_offset * i, 50));
                }
            }
        }
    }
}
