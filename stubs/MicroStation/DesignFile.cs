// Stand-in for the MicroStation CAD program's design file (Bentley.Interop.MicroStationDGN): levels, views and the
// elements of its one model, written by Save as plain XML to "<design file>.xml" beside the design file.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.Interop.MicroStationDGN
{
    public class DesignFile
    {
        public DesignFile(string fullName, bool is3D)
        {
            FullName = fullName;
            Model = new ModelReference(this, is3D);
            Levels = new Levels();
            Levels.Add(new Level("Default"));
            Views = new Views();
            for (int i = 1; i <= 8; i++)
                Views.Add(new View(Model, i, i == 1));
        }

        public string FullName { get; private set; }
        public ModelReference Model { get; private set; }
        public Levels Levels { get; private set; }
        public Views Views { get; private set; }
        public TextStyle SavedTextStyle { get; set; }

        /// <summary>The file Save writes.</summary>
        public string SavedFileName
        {
            get { return FullName + ".xml"; }
        }

        /// <summary>Adds a level; a level of that name already there is an error.</summary>
        public Level AddNewLevel(string LevelName)
        {
            if (Levels.Any(l => l.Name == LevelName))
                throw new ArgumentException("Level already exists: " + LevelName);
            Level level = new Level(LevelName);
            Levels.Add(level);
            return level;
        }

        /// <summary>
        /// Only "&lt;FullName&gt;.xml" is written; no design file is created at FullName itself,
        /// unlike MicroStation's Save, which writes the design file.
        /// </summary>
        public void Save()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = Add(doc, doc, "DesignFile", "name", FullName, "is3D", Model.Is3D.ToString());
            XmlElement levels = Add(doc, root, "Levels");
            foreach (Level level in Levels)
                Add(doc, levels, "Level", "name", level.Name);
            XmlElement views = Add(doc, root, "Views");
            foreach (View view in Views)
            {
                XmlElement v = Add(doc, views, "View", "number", view.Number.ToString(), "open", view.IsOpen.ToString());
                if (!view.Low.Equals(view.High))
                {
                    v.SetAttribute("low", view.Low.ToString());
                    v.SetAttribute("high", view.High.ToString());
                }
            }
            if (SavedTextStyle != null)
                Add(doc, root, "TextStyle", "color", SavedTextStyle.Color.ToString(), "height", Format(SavedTextStyle.Height));
            XmlElement elements = Add(doc, root, "Elements");
            foreach (Element element in Model.Elements)
            {
                XmlElement e = element.Write(doc, elements);
                foreach (ECInstance instance in element.Instances)
                {
                    XmlElement i = Add(doc, e, "Instance", "schema", instance.SchemaName, "class", instance.ClassName, "source", instance.Source);
                    XmlDocument data = new XmlDocument();
                    data.LoadXml(instance.Xml);
                    i.AppendChild(doc.ImportNode(data.DocumentElement, true));
                }
            }
            doc.Save(SavedFileName);
        }

        internal static XmlElement Add(XmlDocument doc, XmlNode parent, string tag, params string[] attributes)
        {
            XmlElement e = doc.CreateElement(tag);
            for (int i = 0; i < attributes.Length; i += 2)
                e.SetAttribute(attributes[i], attributes[i + 1]);
            parent.AppendChild(e);
            return e;
        }

        internal static string Format(double value)
        {
            return value.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    public class ModelReference
    {
        internal ModelReference(DesignFile designFile, bool is3D)
        {
            DesignFile = designFile;
            Is3D = is3D;
            Elements = new List<Element>();
        }

        public DesignFile DesignFile { get; private set; }
        public bool Is3D { get; private set; }
        public List<Element> Elements { get; private set; }
    }

    public class Level
    {
        internal Level(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    public class Levels : List<Level>
    {
        /// <summary>A level by name, or by 1-based number.</summary>
        public Level this[object Index]
        {
            get
            {
                if (Index is string)
                    return this.First(l => l.Name == (string)Index);
                return base[Convert.ToInt32(Index) - 1];
            }
        }

        /// <summary>Levels are kept in the design file at once and written with it by Save.</summary>
        public void Rewrite()
        {
        }
    }

    public class Views : List<View>
    {
        /// <summary>A view by its 1-based number.</summary>
        public new View this[int Index]
        {
            get { return base[Index - 1]; }
        }
    }

    public class View
    {
        private readonly ModelReference model;

        internal View(ModelReference model, int number, bool isOpen)
        {
            this.model = model;
            Number = number;
            IsOpen = isOpen;
        }

        public int Number { get; private set; }
        public bool IsOpen { get; set; }

        /// <summary>The corners of the volume the view shows, set by Fit.</summary>
        public Point3d Low { get; private set; }
        public Point3d High { get; private set; }

        /// <summary>Makes the view show the range of all elements of the model.</summary>
        public void Fit(bool IncludeTransients)
        {
            // IncludeTransients is ignored, and Fit only records the range in Low and High for
            // Save to write, whereas MicroStation changes the area the view shows; an empty model
            // leaves both corners as they were.
            if (model.Elements.Count == 0)
                return;
            Point3d low = new Point3d(double.MaxValue, double.MaxValue, double.MaxValue);
            Point3d high = new Point3d(double.MinValue, double.MinValue, double.MinValue);
            foreach (Element element in model.Elements)
            {
                Point3d lo, hi;
                element.Range(out lo, out hi);
                low = new Point3d(Math.Min(low.X, lo.X), Math.Min(low.Y, lo.Y), Math.Min(low.Z, lo.Z));
                high = new Point3d(Math.Max(high.X, hi.X), Math.Max(high.Y, hi.Y), Math.Max(high.Z, hi.Z));
            }
            Low = low;
            High = high;
        }

        /// <summary>Nothing is drawn by the stand-in.</summary>
        public void Redraw()
        {
        }
    }
}
