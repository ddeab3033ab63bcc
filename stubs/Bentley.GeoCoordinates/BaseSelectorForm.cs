// Replacement for the Bentley.GeoCoordinates library: the coordinate system picker. A plain list of the catalogue's
// key names and descriptions, favourites first; favourites are the keys picked before, kept in the favourites file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Bentley.GeoCoordinates
{
    public class BaseSelectorForm : Form
    {
        private readonly string favoritesFile;
        private readonly List<string> favorites = new List<string>();
        private readonly ListBox list = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };

        public BaseSelectorForm(string title, BaseGeoCoordinateSystem initialSystem, string favoritesFile)
        {
            this.favoritesFile = favoritesFile;
            if (!string.IsNullOrEmpty(favoritesFile) && File.Exists(favoritesFile))
                favorites.AddRange(XDocument.Load(favoritesFile).Root.Elements("KeyName").Select(e => e.Value));

            var entries = GeoCoordinateManager.Systems.Select(s => new Entry(s.Element(GeoCoordinateManager.Ns + "KeyName").Value.Trim(),
                s.Element(GeoCoordinateManager.Ns + "Description").Value.Trim())).ToList();
            list.Items.AddRange(entries.Where(e => favorites.Contains(e.Key)).Select(e => new Entry("* " + e.Key, e.Description, e.Key))
                .Concat(entries).ToArray());
            if (initialSystem != null)
                list.SelectedIndex = entries.FindIndex(e => e.Key == initialSystem.Name) + list.Items.Count - entries.Count;
            list.DoubleClick += (s, e) => { if (list.SelectedItem != null) { DialogResult = DialogResult.OK; } };

            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            var buttons = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            buttons.Controls.Add(ok);
            buttons.Controls.Add(cancel);
            Controls.Add(list);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            Text = title;
            Width = 560;
            Height = 420;
            StartPosition = FormStartPosition.CenterScreen;
        }

        // The picked system, or null where none is picked.
        public BaseGeoCoordinateSystem SelectedGCS
        {
            get { return list.SelectedItem == null ? null : new BaseGeoCoordinateSystem(((Entry)list.SelectedItem).Key); }
        }

        // Adds a picked system to the favourites and writes the favourites file.
        public void SaveFavorites()
        {
            if (string.IsNullOrEmpty(favoritesFile))
                return;
            if (DialogResult == DialogResult.OK && list.SelectedItem != null && !favorites.Contains(((Entry)list.SelectedItem).Key))
                favorites.Add(((Entry)list.SelectedItem).Key);
            new XDocument(new XElement("Favorites", favorites.Select(k => new XElement("KeyName", k)))).Save(favoritesFile);
        }

        private class Entry
        {
            public Entry(string label, string description, string key = null)
            {
                Label = label;
                Description = description;
                Key = key ?? label;
            }
            public string Label { get; }
            public string Description { get; }
            public string Key { get; }
            public override string ToString() { return Label + "  -  " + Description; }
        }
    }
}
