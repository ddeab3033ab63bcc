// Stand-in for the MicroStation CAD program's elements (Bentley.Interop.MicroStationDGN): each holds its geometry,
// level, colour and the EC instances attached to it; MdlElementDescrP hands out a handle that the iModel toolkit
// stand-in resolves back to the element.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.Interop.MicroStationDGN
{
    public abstract class Element
    {
        private static readonly Dictionary<int, Element> descriptors = new Dictionary<int, Element>();

        protected Element(ModelReference model)
        {
            Model = model;
            // New elements always start on the Default level with colour 0, whatever Template the
            // Create methods get, whereas MicroStation takes level and symbology from the template
            // or the active settings.
            Level = model.DesignFile.Levels["Default"];
            Instances = new List<ECInstance>();
        }

        public ModelReference Model { get; private set; }
        public Level Level { get; set; }
        public int Color { get; set; }
        public List<ECInstance> Instances { get; private set; }

        public void let_Level(Level value)
        {
            Level = value;
        }

        /// <summary>A handle of the element's descriptor, valid in this process.</summary>
        public int MdlElementDescrP(bool Rewrite)
        {
            lock (descriptors)
            {
                // Rewrite is ignored, and the handle is a number counted from 1, the same on each
                // call for one element, not the address of a descriptor as in MicroStation;
                // FromDescriptor maps it back and gives null for any other number.
                int handle = descriptors.FirstOrDefault(d => d.Value == this).Key;
                if (handle == 0)
                {
                    handle = descriptors.Count + 1;
                    descriptors.Add(handle, this);
                }
                return handle;
            }
        }

        internal static Element FromDescriptor(IntPtr descriptor)
        {
            lock (descriptors)
            {
                Element element;
                descriptors.TryGetValue(descriptor.ToInt32(), out element);
                return element;
            }
        }

        /// <summary>Nothing is drawn by the stand-in.</summary>
        public void Redraw(MsdDrawingMode DrawMode)
        {
        }

        internal abstract IEnumerable<Point3d> KeyPoints();

        internal virtual void Range(out Point3d low, out Point3d high)
        {
            low = new Point3d(KeyPoints().Min(p => p.X), KeyPoints().Min(p => p.Y), KeyPoints().Min(p => p.Z));
            high = new Point3d(KeyPoints().Max(p => p.X), KeyPoints().Max(p => p.Y), KeyPoints().Max(p => p.Z));
        }

        internal virtual XmlElement Write(XmlDocument doc, XmlNode parent)
        {
            XmlElement e = DesignFile.Add(doc, parent, GetType().Name.Replace("Element", ""), "level", Level.Name,
                "color", Color.ToString());
            foreach (Point3d p in KeyPoints())
                DesignFile.Add(doc, e, "Point").InnerText = p.ToString();
            return e;
        }
    }

    /// <summary>An EC instance (its XML) attached to an element.</summary>
    public class ECInstance
    {
        public string SchemaName { get; set; }
        public string ClassName { get; set; }
        public string Source { get; set; }
        public string Xml { get; set; }
    }

    /// <summary>A cylinder of one radius from BasePoint to TopPoint.</summary>
    public class ConeElement : Element
    {
        internal ConeElement(ModelReference model, double radius, Point3d basePoint, Point3d topPoint) : base(model)
        {
            Radius = radius;
            BasePoint = basePoint;
            TopPoint = topPoint;
        }

        public double Radius { get; private set; }
        public Point3d BasePoint { get; private set; }
        public Point3d TopPoint { get; private set; }

        internal override IEnumerable<Point3d> KeyPoints()
        {
            return new[] { BasePoint, TopPoint };
        }

        internal override void Range(out Point3d low, out Point3d high)
        {
            base.Range(out low, out high);
            // The radius pads only X and Y, which matches MicroStation's range only for a cone
            // whose axis runs along Z.
            low = new Point3d(low.X - Radius, low.Y - Radius, low.Z);
            high = new Point3d(high.X + Radius, high.Y + Radius, high.Z);
        }

        internal override XmlElement Write(XmlDocument doc, XmlNode parent)
        {
            XmlElement e = base.Write(doc, parent);
            e.SetAttribute("radius", DesignFile.Format(Radius));
            return e;
        }
    }

    public class TextElement : Element
    {
        /// <summary>
        /// Text starts with a default style, height and width 1 and colour 0, not the active text
        /// style that MicroStation would apply.
        /// </summary>
        private TextStyle textStyle = new TextStyle();

        internal TextElement(ModelReference model, string text, Point3d origin, Matrix3d rotation) : base(model)
        {
            Text = text;
            Origin = origin;
            Rotation = rotation;
        }

        public string Text { get; private set; }
        public Point3d Origin { get; private set; }
        public Matrix3d Rotation { get; private set; }
        public bool IsViewIndependent { get; set; }

        /// <summary>The element's own style: setting it takes a copy.</summary>
        public TextStyle TextStyle
        {
            get { return textStyle; }
            set { textStyle = value.Copy(); }
        }

        internal override IEnumerable<Point3d> KeyPoints()
        {
            return new[] { Origin };
        }

        internal override XmlElement Write(XmlDocument doc, XmlNode parent)
        {
            XmlElement e = base.Write(doc, parent);
            e.SetAttribute("color", TextStyle.Color.ToString());
            e.SetAttribute("text", Text);
            e.SetAttribute("height", DesignFile.Format(TextStyle.Height));
            e.SetAttribute("width", DesignFile.Format(TextStyle.Width));
            e.SetAttribute("justification", TextStyle.Justification.ToString());
            e.SetAttribute("viewIndependent", IsViewIndependent.ToString());
            return e;
        }
    }

    public class LineElement : Element
    {
        internal LineElement(ModelReference model, Point3d[] vertices) : base(model)
        {
            Vertices = vertices;
        }

        public Point3d[] Vertices { get; private set; }

        internal override IEnumerable<Point3d> KeyPoints()
        {
            return Vertices;
        }
    }

    public class ShapeElement : LineElement
    {
        internal ShapeElement(ModelReference model, Point3d[] vertices, MsdFillMode fillMode) : base(model, vertices)
        {
            FillMode = fillMode;
        }

        public MsdFillMode FillMode { get; private set; }
    }

    public class PointStringElement : LineElement
    {
        internal PointStringElement(ModelReference model, Point3d[] vertices, bool disjoint) : base(model, vertices)
        {
            Disjoint = disjoint;
        }

        public bool Disjoint { get; private set; }
    }
}
