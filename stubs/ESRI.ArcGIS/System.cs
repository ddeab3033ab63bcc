// Stand-in for the GIS desktop program's object model (ESRI.ArcGIS.esriSystem, .SystemUI, .ADF): identifiers,
// property sets, the variant stream a document keeps an extension's settings in, extension and command contracts,
// and the BaseCommand/BaseTool classes a plug-in derives its commands from. Only what the plug-in calls.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.esriSystem
{
    public interface IUID { string Value { get; set; } }
    public interface UID : IUID { }
    public class UIDClass : UID
    {
        public string Value { get; set; }
    }

    public interface IVariantStream
    {
        object Read();
        void Write(object value);
    }

    /// <summary>The values an extension writes into a document, read back in the same order.</summary>
    public class VariantStreamClass : IVariantStream
    {
        private readonly List<object> _values = new List<object>();
        private int _next;
        public VariantStreamClass() { }
        public VariantStreamClass(IEnumerable<object> values) { _values.AddRange(values); }
        public IList<object> Values { get { return _values; } }
        public object Read()
        {
            if (_next >= _values.Count) throw new System.Runtime.InteropServices.COMException("Read past the end of the stream.");
            return _values[_next++];
        }
        public void Write(object value) { _values.Add(value); }
    }

    public interface IPersistVariant
    {
        UID ID { get; }
        void Load(IVariantStream Stream);
        void Save(IVariantStream Stream);
    }

    public enum esriExtensionState { esriESEnabled = 0, esriESDisabled = 1, esriESUnavailable = 2 }

    public interface IExtension
    {
        string Name { get; }
        void Startup(ref object initializationData);
        void Shutdown();
    }

    public interface IExtensionConfig
    {
        string ProductName { get; }
        string Description { get; }
        esriExtensionState State { get; set; }
    }

    public interface IPropertySet
    {
        void SetProperty(string Name, object Value);
        object GetProperty(string Name);
    }

    public class PropertySetClass : IPropertySet
    {
        private readonly Dictionary<string, object> _props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public void SetProperty(string Name, object Value) { _props[Name] = Value; }
        public object GetProperty(string Name) { object v; return _props.TryGetValue(Name, out v) ? v : null; }
    }

    public interface IName { object Open(); }

    public interface ITrackCancel { }

    public enum esriDrawPhase { esriDPGeography = 1, esriDPAnnotation = 2, esriDPSelection = 4 }

    public interface IStatusBar
    {
        void set_Message(int pane, string message);
        string get_Message(int pane);
    }

    public class StatusBarClass : IStatusBar
    {
        private readonly Dictionary<int, string> _panes = new Dictionary<int, string>();
        public void set_Message(int pane, string message) { _panes[pane] = message; }
        public string get_Message(int pane) { string m; return _panes.TryGetValue(pane, out m) ? m : ""; }
    }
}

namespace ESRI.ArcGIS.SystemUI
{
    public interface ICommand
    {
        string Caption { get; }
        string Name { get; }
        string Category { get; }
        string Message { get; }
        string Tooltip { get; }
        bool Enabled { get; }
        bool Checked { get; }
        string HelpFile { get; }
        void OnCreate(object hook);
        void OnClick();
    }

    /// <summary>A menu item whose entries are made when its menu pops up.</summary>
    public interface IMultiItem
    {
        string Caption { get; }
        int OnPopup(object hook);
        string get_ItemCaption(int index);
        void OnItemClick(int index);
    }

    public interface ITool
    {
        void OnMouseDown(int Button, int Shift, int X, int Y);
        void OnMouseMove(int Button, int Shift, int X, int Y);
        void OnMouseUp(int Button, int Shift, int X, int Y);
        bool OnContextMenu(int X, int Y);
        bool Deactivate();
    }
}

namespace ESRI.ArcGIS.ADF.BaseClasses
{
    using ESRI.ArcGIS.SystemUI;

    public abstract class BaseCommand : ICommand
    {
        protected string m_caption = "";
        protected string m_category = "";
        protected string m_message = "";
        protected string m_toolTip = "";
        protected string m_name = "";
        protected string m_helpFile = null;
        protected bool m_enabled = true;
        protected bool m_checked = false;
        protected System.Drawing.Bitmap m_bitmap;

        public virtual string Caption { get { return m_caption; } }
        public virtual string Name { get { return m_name; } }
        public virtual string Category { get { return m_category; } }
        public virtual string Message { get { return m_message; } }
        public virtual string Tooltip { get { return m_toolTip; } }
        public virtual bool Enabled { get { return m_enabled; } }
        public virtual bool Checked { get { return m_checked; } }
        public virtual string HelpFile { get { return m_helpFile; } }
        public System.Drawing.Bitmap Bitmap { get { return m_bitmap; } }
        public abstract void OnCreate(object hook);
        public virtual void OnClick() { }
    }

    public abstract class BaseTool : BaseCommand, ITool
    {
        protected System.Windows.Forms.Cursor m_cursor;
        public virtual void OnMouseDown(int Button, int Shift, int X, int Y) { }
        public virtual void OnMouseMove(int Button, int Shift, int X, int Y) { }
        public virtual void OnMouseUp(int Button, int Shift, int X, int Y) { }
        public virtual bool OnContextMenu(int X, int Y) { return false; }
        public virtual bool Deactivate() { return true; }
    }
}

namespace ESRI.ArcGIS.ADF.CATIDs
{
    /// <summary>
    /// Component categories: registering a class writes "Implemented Categories\{CATID}" under its CLSID key,
    /// as the GIS program's registrar does (in Mono's own registry here).
    /// </summary>
    public static class ControlsCommands
    {
        public const string CATID = "{B284D891-22EE-4F12-A0A9-B1DDED9197F4}";
        public static void Register(string CLSID) { Category.Register(CLSID, CATID); }
        public static void Unregister(string CLSID) { Category.Unregister(CLSID, CATID); }
    }

    public static class MxExtension
    {
        public const string CATID = "{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}";
        public static void Register(string CLSID) { Category.Register(CLSID, CATID); }
        public static void Unregister(string CLSID) { Category.Unregister(CLSID, CATID); }
    }

    internal static class Category
    {
        internal static void Register(string regKey, string catid)
        {
            Microsoft.Win32.Registry.SetValue(regKey + "\\Implemented Categories\\" + catid, "", "");
        }

        internal static void Unregister(string regKey, string catid)
        {
            string sub = regKey.Substring(regKey.IndexOf('\\') + 1) + "\\Implemented Categories\\" + catid;
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(sub, false);
        }
    }
}
