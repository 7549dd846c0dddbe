/*
 * Paints one track as a thick horizontal bar at height Offset, placed by the last value in Ticks
 * and stretched over Duration units of the Minimum to Maximum range. When the start lies inside
 * the range it draws black end caps, a Fill-coloured body, head and tail segments sized by
 * TrimmStart and TrimmEnd, the Symbol glyph at the centre and a triangle at each end. When the
 * start lies before Minimum, only the visible remainder is drawn, clipped at x 0.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Controls.Primitives;
using System.Globalization;

namespace Prototype.Components.Timeline
{
    public class TrackBar : TickBar
    {
        /// <summary>
        /// Y of the bar's centre line; the glyph and the triangles are placed relative to it.
        /// </summary>
        public int Offset = 20;//跟游标保持上下关系，这里的上下关系用Y能看出来
        public int Duration = 10;//持续时间，这里的单位是统一的
        public string Symbol = "\xE193";//箭头图标
        /// <summary>
        /// Units cut from the head and the tail; any value above zero switches the end segments
        /// from salmon to khaki.
        /// </summary>
        public int TrimmStart = 0;
        public int TrimmEnd = 0;
        public bool Overlaping = false;
        public string TrackType;
        protected override void OnRender(DrawingContext dc)
        {
            Brush _fillBrush = new SolidColorBrush(Colors.Black);
            Brush _backgroundBrush = Fill;
            Brush _trimmingBrush = new SolidColorBrush(Colors.Khaki);//深黄
            Brush _overlappingBrush = new SolidColorBrush(Colors.LightSalmon);
            // All strokes are 20 pixels thick and centred on y Offset, so the bar spans Offset−10
            // to Offset+10 and the triangles sit just above it.
            Pen _overlappingPen = new Pen(_overlappingBrush, 20);
            if(TrimmEnd > 0 || TrimmStart > 0)
            {
                _overlappingPen = new Pen(_trimmingBrush,20);
            }
            Pen _backgroundPen = new Pen(_backgroundBrush, 20);
            Pen _pen = new Pen(_fillBrush, 20);
            var _actualSize = new Size(ActualWidth, ActualHeight);
            // Pixels per unit, the units of the start and Duration.
            double _offset = _actualSize.Width / ((Maximum - Minimum));
            // The start comes from the final entry of Ticks, so Ticks must hold at least one
            // value.
            double _start = Ticks[Ticks.Count - 1];
            // The cast truncates a fractional start, so 5.7 becomes 5. Then x is _offset times
            // this: width 600 and range 0..60 give _offset 10, so a start of 5 lands at x 50.
            int _tickIndex = (int)(_start - Minimum);
            if(_start >= Minimum)
            {
                // With _offset 10, start x 50, Duration 10, TrimmStart 1 and TrimmEnd 2, the caps
                // take 50–52 and 148–150, the head 52–62, the body 62–128 and the tail 128–148;
                // with no trimming the head and tail shrink to zero length.
                dc.DrawLine(_pen, new Point(_offset * _tickIndex, Offset ), new Point(_offset * _tickIndex + 2, Offset));
                dc.DrawLine(_backgroundPen, new Point(_offset * _tickIndex +_offset * TrimmStart + 2, Offset), new Point(_offset * _tickIndex + _offset * (Duration - TrimmEnd) - 2 , Offset));
                dc.DrawLine(_overlappingPen, new Point(_offset * _tickIndex + _offset * (Duration - TrimmEnd) - 2, Offset), new Point(_offset * _tickIndex + _offset * Duration - 2, Offset));
                dc.DrawLine(_overlappingPen, new Point(_offset * _tickIndex + 2, Offset), new Point(_offset * _tickIndex + _offset * TrimmStart + 2, Offset));
                dc.DrawLine(_pen, new Point(_offset * _tickIndex + _offset * Duration - 2, Offset), new Point(_offset * _tickIndex + _offset * Duration, Offset));
                //绘制标题

                int _fontSize = 12;
                FormattedText _formattedText = new FormattedText(this.Symbol,
                    CultureInfo.GetCultureInfo("en-us"),
                    FlowDirection.LeftToRight,
                    new Typeface(new FontFamily("Segoe MDL2 Assets"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                    _fontSize, _fillBrush);
                // Symbol is centred on the bar: a 12 pixel font, shifted 6 left of the midpoint,
                // with its top half the font size above Offset.
                dc.DrawText(_formattedText, new Point(_offset * _tickIndex + _offset * Duration / 2  - 6, Offset - _fontSize /2));//绘制文本

                //绘制图标
                PathFigure _triangle = new PathFigure
                {
                    StartPoint = new Point(_offset * _tickIndex, Offset -10),
                    IsClosed = true
                };
                LineSegment[] _lineSegments = new LineSegment[]
                {
                    new LineSegment( new Point(_offset * _tickIndex, Offset - 17), true ),
                    new LineSegment( new Point(_offset * _tickIndex + 7, Offset - 10 ), true )
                };
                _triangle.Segments = new PathSegmentCollection(_lineSegments);
                PathGeometry _path = new PathGeometry(new PathFigure[] { _triangle });
                // Each triangle is a filled right triangle, 7 wide and 7 tall, standing on the
                // bar's top edge at one end of the track.
                dc.DrawGeometry(Brushes.Black, null, _path);//绘制实心三角

                _triangle = new PathFigure
                {
                    StartPoint = new Point(_offset * _tickIndex + _offset * Duration - 7, Offset - 10),
                    IsClosed = true
                };
                _lineSegments = new LineSegment[]
                {
                    new LineSegment( new Point(_offset * _tickIndex + _offset * Duration, Offset - 17), true ),
                    new LineSegment( new Point(_offset * _tickIndex + _offset * Duration, Offset -10 ), true )
                };
                _triangle.Segments = new PathSegmentCollection(_lineSegments);
                _path = new PathGeometry(new PathFigure[] { _triangle });
                dc.DrawGeometry(Brushes.Black, null, _path);//绘制实心三角

            }
            else
            {
                // A track that starts before Minimum is drawn only if it ends inside the range,
                // and it gets no start cap, trim segments or start triangle.
                if (_start + Duration > Minimum)
                {
                    // With Minimum 10, start 5, Duration 10 and _offset 10, the end lands at x 50,
                    // so the body fills 0–48 and the cap 48–50.
                    dc.DrawLine(_backgroundPen, new Point(0, Offset), new Point((_start + Duration - Minimum) * _offset - 2, Offset));
                    dc.DrawLine(_pen, new Point((_start + Duration - Minimum) * _offset - 2, Offset), new Point((_start + Duration - Minimum) * _offset, Offset));
                    double _baseOffset = (_start + Duration - Minimum) * _offset;
                    // The glyph is skipped when 15 pixels or less of the track is visible, and
                    // otherwise it is centred in that visible part.
                    if (_baseOffset > 15)
                    {
                        int _fontSize = 12;
                        FormattedText _formattedText = new FormattedText(this.Symbol,
                            CultureInfo.GetCultureInfo("en-us"),
                            FlowDirection.LeftToRight,
                            new Typeface(new FontFamily("Segoe MDL2 Assets"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                            _fontSize, _fillBrush);
                        dc.DrawText(_formattedText, new Point(_baseOffset / 2 - 6, Offset - _fontSize / 2));//绘制文本
                    }
                    //绘制实心三角
                    PathFigure _triangle = new PathFigure
                    {
                        StartPoint = new Point((_start + Duration - Minimum) * _offset - 7, Offset - 10),
                        IsClosed = true
                    };
                    LineSegment[] _lineSegments = new LineSegment[]
                        {
                            new LineSegment( new Point((_start + Duration - Minimum) * _offset, Offset - 17), true),
                            new LineSegment( new Point((_start + Duration - Minimum) * _offset, Offset -10 ) , true),
                        };
                    _triangle.Segments = new PathSegmentCollection(_lineSegments);
                    PathGeometry _path = new PathGeometry(new PathFigure[] { _triangle });
                    dc.DrawGeometry(Brushes.Black, null, _path);//绘制实心三角
                }
            }
        }
    }
}
