// The SE stand-in (stubs/SEStandIn). Solid Edge is a CAD host program and is not rebuilt: this is
// a plain in-memory application that lets the tools run. It opens documents from the stand-in's
// plain-text document file (Fields.cs, Document.cs), creates commands whose mouse hands over the
// element under a picked point (Command.cs), and reports its version from a setting as an
// installed Solid Edge would (SE_STANDIN_VERSION, default 219.00.00.105).
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Application : FW.Application
    {
        internal readonly List<Document> Docs = new List<Document>();
        private readonly Window _window = new Window();
        private readonly Dictionary<FW.ApplicationGlobalConstants, object> _globals = new Dictionary<FW.ApplicationGlobalConstants, object>
        {
            { FW.ApplicationGlobalConstants.seApplicationGlobalHighlightColor, 0x00FFFF },
            { FW.ApplicationGlobalConstants.seApplicationGlobalSelectedColor, 0x0000FF },
        };
        private string _statusBar = "";

        public Application()
        {
            Visible = true;
            Interactive = true;
            ScreenUpdating = true;
            DisplayAlerts = true;
        }

        /// <summary>Prints what the application shows (status bar changes); the host runner sets it.</summary>
        public Action<string> Log { get; set; }

        /// <summary>The commands created so far, newest last.</summary>
        public List<Command> Commands { get; } = new List<Command>();

        public string Version
        {
            get
            {
                string v = System.Environment.GetEnvironmentVariable("SE_STANDIN_VERSION");
                return string.IsNullOrEmpty(v) ? "219.00.00.105" : v;
            }
        }

        public string Name { get { return "Solid Edge (stand-in)"; } }
        public Document Active { get; internal set; }
        public object ActiveDocument { get { return Active; } }
        public FW.DocumentTypeConstants ActiveDocumentType { get { return Active == null ? FW.DocumentTypeConstants.igUnknownDocument : Active.Type; } }
        public string ActiveEnvironment { get { return Active == null ? "" : Active.Environment; } }
        public object ActiveWindow { get { return _window; } }
        public object Documents { get { return new Documents(this); } }
        public int WindowState { get; set; }
        /// <summary>
        /// hWnd is always 0 in this stub, unlike Solid Edge, which returns the handle of its main
        /// window.
        /// </summary>
        public int hWnd { get { return 0; } }
        public bool DisplayAlerts { get; set; }
        public bool ScreenUpdating { get; set; }
        public bool Interactive { get; set; }
        public bool Visible { get; set; }

        public string StatusBar
        {
            get { return _statusBar; }
            set { _statusBar = value ?? ""; if (Log != null && _statusBar.Length > 0) Log("STATUS: " + _statusBar); }
        }

        public object CreateCommand(int CmdFlags)
        {
            var c = new Command(this, CmdFlags);
            Commands.Add(c);
            return c;
        }

        public void GetGlobalParameter(FW.ApplicationGlobalConstants Parameter, ref object Value)
        {
            object v;
            Value = _globals.TryGetValue(Parameter, out v) ? v : null;
        }

        public void SetGlobalParameter(FW.ApplicationGlobalConstants Parameter, object Value) { _globals[Parameter] = Value; }

        public void DoIdle()
        {
            foreach (var c in Commands.Where(c => c.Running).ToList()) c.RaiseIdle();
        }

        /// <summary>Opens a document file and makes it the active document.</summary>
        public Document Open(string path)
        {
            path = OnDisk(path);
            var doc = Docs.FirstOrDefault(d => string.Equals(d.FullName, System.IO.Path.GetFullPath(path), StringComparison.OrdinalIgnoreCase));
            if (doc == null)
            {
                doc = Document.Load(this, path);
                Docs.Add(doc);
            }
            Active = doc;
            return doc;
        }

        internal void CloseDocument(Document doc)
        {
            Docs.Remove(doc);
            if (Active == doc) Active = Docs.LastOrDefault();
        }
    }

    /// <summary>The open documents (Application.Documents).</summary>
    public partial class Documents : IEnumerable
    {
        private readonly Application _app;

        internal Documents(Application app) { _app = app; }

        public int Count { get { return _app.Docs.Count; } }
        public object Application { get { return _app; } }

        public object Item(object Index)
        {
            if (Index is string) return _app.Docs.First(d => d.Name == (string)Index || d.FullName == (string)Index);
            return _app.Docs[Convert.ToInt32(Index) - 1];
        }

        public object Open(string Filename) { return _app.Open(Filename); }

        public IEnumerator GetEnumerator() { return _app.Docs.ToList().GetEnumerator(); }
    }

    /// <summary>The application's window and its selection.</summary>
    public class Window : FW.Window
    {
        private readonly SelectSet _selectSet = new SelectSet();
        public FW.SelectSet SelectSet { get { return _selectSet; } }
    }

    public class SelectSet : FW.SelectSet
    {
        private readonly List<object> _items = new List<object>();

        public int Count { get { return _items.Count; } }
        public object Item(object Index) { return _items[Convert.ToInt32(Index) - 1]; }
        public void Add(object Item) { if (!_items.Contains(Item)) _items.Add(Item); }
        public void RemoveAll() { _items.Clear(); }
        public IEnumerator GetEnumerator() { return _items.ToList().GetEnumerator(); }
    }
}
