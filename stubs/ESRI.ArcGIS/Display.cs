// Stand-in for the GIS desktop program's display library (ESRI.ArcGIS.Display): the screen display of a view
// with its transformation between device pixels and map units, the symbols and colours drawn with, the
// rubber-band envelope feedback. The display keeps what was drawn on it since the last full redraw.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Display
{
    public struct tagRECT
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }

    public interface IColor { int RGB { get; } }

    public interface IRgbColor : IColor
    {
        int Red { get; set; }
        int Green { get; set; }
        int Blue { get; set; }
    }

    public class RgbColorClass : IRgbColor
    {
        public int Red { get; set; }
        public int Green { get; set; }
        public int Blue { get; set; }
        public int RGB { get { return Red | (Green << 8) | (Blue << 16); } }
    }

    public interface ISymbol { }

    public interface ITextSymbol : ISymbol
    {
        double Size { get; set; }
        IColor Color { get; set; }
    }

    public class TextSymbolClass : ITextSymbol
    {
        public double Size { get; set; }
        public IColor Color { get; set; }
    }

    public interface ISimpleMarkerSymbol : ISymbol
    {
        double Size { get; set; }
        IColor Color { get; set; }
    }

    public class SimpleMarkerSymbolClass : ISimpleMarkerSymbol
    {
        public double Size { get; set; }
        public IColor Color { get; set; }
    }

    public interface IDisplayTransformation
    {
        tagRECT DeviceFrame { get; }
        IEnvelope VisibleBounds { get; set; }
        IPoint ToMapPoint(int x, int y);
    }

    public class DisplayTransformationClass : IDisplayTransformation
    {
        private tagRECT _frame;
        private IEnvelope _bounds = new EnvelopeClass { XMin = 0, YMin = 0, XMax = 1, YMax = 1 };

        public DisplayTransformationClass(int width, int height)
        {
            _frame = new tagRECT { left = 0, top = 0, right = width, bottom = height };
        }

        public tagRECT DeviceFrame { get { return _frame; } }

        public IEnvelope VisibleBounds
        {
            get { return _bounds; }
            set { _bounds = new EnvelopeClass { XMin = value.XMin, YMin = value.YMin, XMax = value.XMax, YMax = value.YMax }; }
        }

        /// <summary>Pixel (x right, y down from the top-left corner) to map units.</summary>
        public IPoint ToMapPoint(int x, int y)
        {
            double sx = _bounds.Width / (_frame.right - _frame.left), sy = _bounds.Height / (_frame.bottom - _frame.top);
            return new PointClass(_bounds.XMin + (x - _frame.left) * sx, _bounds.YMax - (y - _frame.top) * sy);
        }

        internal double MapUnitsPerPixel { get { return _bounds.Width / (_frame.right - _frame.left); } }
    }

    public interface IDisplay
    {
        IDisplayTransformation DisplayTransformation { get; }
        void SetSymbol(ISymbol sym);
        void DrawPoint(IGeometry geometry);
    }

    public interface IScreenDisplay : IDisplay { }

    public class ScreenDisplayClass : IScreenDisplay, ESRI.ArcGIS.ArcMapUI.IAppDisplay
    {
        public IScreenDisplay FocusScreen { get { return this; } }
        private readonly DisplayTransformationClass _transform;
        private ISymbol _symbol;
        private readonly List<KeyValuePair<IGeometry, ISymbol>> _drawn = new List<KeyValuePair<IGeometry, ISymbol>>();

        public ScreenDisplayClass(int width, int height) { _transform = new DisplayTransformationClass(width, height); }

        public IDisplayTransformation DisplayTransformation { get { return _transform; } }
        public void SetSymbol(ISymbol sym) { _symbol = sym; }
        /// <summary>
        /// Records the geometry together with the symbol from the last SetSymbol call, where the
        /// library's display draws pixels; nothing here checks that drawing happens between
        /// StartDrawing and FinishDrawing.
        /// </summary>
        public void DrawPoint(IGeometry geometry) { _drawn.Add(new KeyValuePair<IGeometry, ISymbol>(geometry, _symbol)); }

        /// <summary>What was drawn since the last full redraw, each with the symbol it was drawn with.</summary>
        public IList<KeyValuePair<IGeometry, ISymbol>> Drawn { get { return _drawn; } }
        /// <summary>
        /// Takes no device context or cache id, unlike the library's StartDrawing(hDC, cacheID),
        /// and only empties the list that Drawn returns.
        /// </summary>
        public void StartDrawing() { _drawn.Clear(); }
    }

    public interface INewEnvelopeFeedback
    {
        IScreenDisplay Display { get; set; }
        void Start(IPoint point);
        void MoveTo(IPoint point);
        IEnvelope Stop();
    }

    public class NewEnvelopeFeedbackClass : INewEnvelopeFeedback
    {
        private IPoint _start, _current;
        public IScreenDisplay Display { get; set; }
        public void Start(IPoint point) { _start = point; _current = point; }
        /// <summary>
        /// Only stores the point, where the library's feedback draws the rubber-band rectangle on
        /// Display as the mouse moves; this one draws nothing.
        /// </summary>
        public void MoveTo(IPoint point) { _current = point; }

        public IEnvelope Stop()
        {
            if (_start == null) return null;
            return new EnvelopeClass
            {
                XMin = Math.Min(_start.X, _current.X), XMax = Math.Max(_start.X, _current.X),
                YMin = Math.Min(_start.Y, _current.Y), YMax = Math.Max(_start.Y, _current.Y)
            };
        }
    }
}
