// Stand-in for the MicroStation CAD program's COM interface (Bentley.Interop.MicroStationDGN): an application with
// one open design file of one model, which keeps its levels, views and elements and writes them to a plain XML
// file beside the design file on Save. Only the members gINTPlugin calls, and OpenDesignFile for the host's part.
using System;
using System.Collections.Generic;

namespace Bentley.Interop.MicroStationDGN
{
    public class Application
    {
        private readonly Settings activeSettings = new Settings();
        private readonly List<Element> displaySet = new List<Element>();

        public DesignFile ActiveDesignFile { get; private set; }

        public ModelReference ActiveModelReference
        {
            get { return ActiveDesignFile == null ? null : ActiveDesignFile.Model; }
        }

        public Settings ActiveSettings
        {
            get { return activeSettings; }
        }

        /// <summary>The elements shown alone; empty shows all.</summary>
        public List<Element> DisplaySet
        {
            get { return displaySet; }
        }

        /// <summary>The host's part: opens (or starts) the design file at fileName with a 2D or 3D model.</summary>
        public DesignFile OpenDesignFile(string fileName, bool is3D)
        {
            // Nothing is read from fileName: each call starts an empty design with one Default
            // level and eight views, view 1 open, and replaces the active one, whereas
            // MicroStation opens the file's saved contents.
            ActiveDesignFile = new DesignFile(fileName, is3D);
            return ActiveDesignFile;
        }

        public ConeElement CreateConeElement2(Element Template, double Radius, ref Point3d BasePoint, ref Point3d TopPoint)
        {
            return new ConeElement(ActiveModelReference, Radius, BasePoint, TopPoint);
        }

        public TextElement CreateTextElement1(Element Template, string Text, ref Point3d Origin, ref Matrix3d Rotation)
        {
            return new TextElement(ActiveModelReference, Text, Origin, Rotation);
        }

        public LineElement CreateLineElement2(Element Template, ref Point3d StartPoint, ref Point3d EndPoint)
        {
            return new LineElement(ActiveModelReference, new[] { StartPoint, EndPoint });
        }

        public ShapeElement CreateShapeElement1(Element Template, ref Point3d[] Vertices, MsdFillMode FillMode)
        {
            return new ShapeElement(ActiveModelReference, Vertices, FillMode);
        }

        public PointStringElement CreatePointStringElement1(Element Template, ref Point3d[] Vertices, bool Disjoint)
        {
            return new PointStringElement(ActiveModelReference, Vertices, Disjoint);
        }

        /// <summary>Rotation about axis 0 (X), 1 (Y) or 2 (Z) by radians.</summary>
        public Matrix3d Matrix3dFromAxisAndRotationAngle(int Axis, double Radians)
        {
            double c = Math.Cos(Radians), s = Math.Sin(Radians);
            Matrix3d m = new Matrix3d();
            m.RowX = Axis == 0 ? new Point3d(1, 0, 0) : Axis == 1 ? new Point3d(c, 0, s) : new Point3d(c, -s, 0);
            m.RowY = Axis == 0 ? new Point3d(0, c, -s) : Axis == 1 ? new Point3d(0, 1, 0) : new Point3d(s, c, 0);
            m.RowZ = Axis == 0 ? new Point3d(0, s, c) : Axis == 1 ? new Point3d(-s, 0, c) : new Point3d(0, 0, 1);
            return m;
        }

        public void ResetDisplaySet(bool Redraw)
        {
            displaySet.Clear();
        }

        /// <summary>Writes the active settings into the design file.</summary>
        public void SaveSettings()
        {
            // SaveSettings here also writes the whole design, elements included, to the XML file,
            // whereas MicroStation saves only the settings, since it writes elements to the design
            // file as they are added.
            ActiveDesignFile.SavedTextStyle = activeSettings.TextStyle.Copy();
            ActiveDesignFile.Save();
        }
    }

    public class ApplicationClass : Application
    {
    }

    public class Settings
    {
        private TextStyle textStyle = new TextStyle();

        public TextStyle TextStyle
        {
            get { return textStyle; }
            set { textStyle = value.Copy(); }
        }
    }

    public class TextStyle
    {
        public int Color { get; set; }
        public MsdTextJustification Justification { get; set; }
        public MsdTextJustification NodeJustification { get; set; }
        public MsdTextDirection Direction { get; set; }
        public double Height { get; set; } = 1;
        public double Width { get; set; } = 1;

        public TextStyle Copy()
        {
            return (TextStyle)MemberwiseClone();
        }
    }

    public struct Point3d
    {
        public double X;
        public double Y;
        public double Z;

        public Point3d(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", X, Y, Z);
        }
    }

    public struct Matrix3d
    {
        public Point3d RowX;
        public Point3d RowY;
        public Point3d RowZ;
    }

    public enum MsdTextJustification
    {
        msdTextJustificationCenterCenter
    }

    public enum MsdTextDirection
    {
        msdTextDirectionHorizontal
    }

    public enum MsdDrawingMode
    {
        msdDrawingModeNormal
    }

    public enum MsdFillMode
    {
        msdFillModeFilled
    }
}
