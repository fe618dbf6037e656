// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// What Drawing Finder (002) and the Teamcenter library (010) ask of the application:
// - the documents a model is used in (FindWhereUsedDocuments): searches the given folders on disk
//   for document files of the given types whose links (a draft's model links, an assembly's
//   components) name the model; a folder given as Nothing stands for the built-in data
//   management's vault, which the stand-in does not have;
// - model documents loaded for occurrences and model links (LoadModel): the open document of
//   that file, else the file read once and kept (not opened in a window: not in Documents);
// - the application's events (ApplicationEvents: BeforeCommandRun / AfterCommandRun, raised
//   around each command's run, see Command.cs);
// - the PDM object (SolidEdgeTCE): no Teamcenter is connected, so it answers "not managed";
// - the option "use built-in data management" (off unless set);
// - file names found whatever their case (OnDisk), as on Windows, whose file system ignores it:
//   the tools lower-case the paths they hand over.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text.RegularExpressions;
    using FW = SolidEdgeFramework_VALRETIA;

    public partial class Application
    {
        private readonly Dictionary<string, Document> _models = new Dictionary<string, Document>(StringComparer.OrdinalIgnoreCase);
        private ApplicationEvents _events;
        private readonly SolidEdgeTCE _tce = new SolidEdgeTCE();
        private bool _useBiDM;

        public object ApplicationEvents { get { return Events; } }
        internal ApplicationEvents Events { get { return _events ?? (_events = new ApplicationEvents()); } }

        public FW.SolidEdgeTCE SolidEdgeTCE { get { return _tce; } }

        public void Get_Set_UseBiDM_SEOption(bool bGet, ref bool Value)
        {
            if (bGet) Value = _useBiDM;
            else _useBiDM = Value;
        }

        /// <summary>The document of a model file: the open one, else read once from disk (null when the file is missing).</summary>
        internal Document LoadModel(string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path = OnDisk(path))) return null;
            string full = Path.GetFullPath(path);
            var open = Docs.FirstOrDefault(d => string.Equals(d.FullName, full, StringComparison.OrdinalIgnoreCase));
            if (open != null) return open;
            Document doc;
            if (!_models.TryGetValue(full, out doc))
            {
                doc = Document.Load(this, full);
                _models[full] = doc;
            }
            return doc;
        }

        /// <summary>
        /// The documents (full paths, sorted) in the search folders, and their sub-folders when asked, that
        /// match one of the file types (e.g. "*.DFT"; none: all) and use the model.
        /// </summary>
        public object FindWhereUsedDocuments(string ModelFile, object SearchPaths, bool IncludeSubFolders, object FileTypes)
        {
            string model = Path.GetFullPath(OnDisk(ModelFile));
            var patterns = Strings(FileTypes).Select(p => new Regex("^" + Regex.Escape(p).Replace(@"\*", ".*").Replace(@"\?", ".") + "$", RegexOptions.IgnoreCase)).ToList();
            var found = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (string folder in Strings(SearchPaths).Select(OnDisk))
            {
                if (!Directory.Exists(folder)) continue;
                var files = Directory.EnumerateFiles(folder, "*", IncludeSubFolders ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly);
                foreach (string file in files)
                {
                    string name = Path.GetFileName(file);
                    if (patterns.Count > 0 && !patterns.Any(r => r.IsMatch(name))) continue;
                    string full = Path.GetFullPath(file);
                    if (string.Equals(full, model, StringComparison.OrdinalIgnoreCase)) continue;
                    Document doc = Docs.FirstOrDefault(d => string.Equals(d.FullName, full, StringComparison.OrdinalIgnoreCase));
                    if (doc == null)
                    {
                        try { doc = Document.Load(this, full); }
                        catch (FormatException) { continue; } // not a document file
                        catch (IOException) { continue; }
                    }
                    if (doc.UsedFiles.Contains(model, StringComparer.OrdinalIgnoreCase)) found.Add(full);
                }
            }
            return found.ToArray();
        }

        /// <summary>The path of the file or folder on disk whose name matches the path's, case aside (the path when none does).</summary>
        internal static string OnDisk(string path)
        {
            string full = Path.GetFullPath(path), parent = Path.GetDirectoryName(full);
            if (File.Exists(full) || Directory.Exists(full) || parent == null) return path;
            parent = OnDisk(parent);
            string name = Path.GetFileName(full);
            return !Directory.Exists(parent) ? path : Directory.EnumerateFileSystemEntries(parent)
                .FirstOrDefault(e => string.Equals(Path.GetFileName(e), name, StringComparison.OrdinalIgnoreCase)) ?? path;
        }

        /// <summary>The non-empty strings of an array argument (or of a single string).</summary>
        private static IEnumerable<string> Strings(object arg)
        {
            var many = arg as Array;
            IEnumerable<object> items = many != null ? many.Cast<object>() : new[] { arg };
            return items.Select(o => o as string).Where(s => !string.IsNullOrEmpty(s));
        }
    }

    public partial class Documents : FW.Documents
    {
    }

    /// <summary>The application's events: a command's run begins with BeforeCommandRun and ends with AfterCommandRun.</summary>
    public class ApplicationEvents : FW.ISEApplicationEvents_Event
    {
        public event FW.ISEApplicationEvents_CommandRunEventHandler BeforeCommandRun;
        public event FW.ISEApplicationEvents_CommandRunEventHandler AfterCommandRun;

        public void RaiseBeforeCommandRun(int commandId) { if (BeforeCommandRun != null) BeforeCommandRun(commandId); }
        public void RaiseAfterCommandRun(int commandId) { if (AfterCommandRun != null) AfterCommandRun(commandId); }
    }

    /// <summary>
    /// The PDM (Teamcenter) object of an installation without Teamcenter: the mode is "not active",
    /// files have no item ids, nothing is checked out; asking the server fails as it does when
    /// no server is connected.
    /// </summary>
    public class SolidEdgeTCE : FW.SolidEdgeTCE
    {
        public void GetTeamCenterMode(ref bool bIsActive) { bIsActive = false; }
        public void GetTeamcenterVersion(ref string VersionText, ref string ReleaseText) { VersionText = ""; ReleaseText = ""; }
        public void GetPDMCachePath(ref string Path) { Path = ""; }
        public void GetDocumentUID(string FileName, ref string ItemID, ref string RevisionID) { ItemID = ""; RevisionID = ""; }
        public void GetDatasetNameFromCookie(string FileName, ref string DatasetName) { DatasetName = ""; }
        public int IsTeamCenterFileCheckedOut(string FileName) { return 0; }

        public void GetListOfFilesFromTeamcenterServer(string ItemID, string RevisionID, ref object ListOfFiles, ref int NumberOfFiles) { throw NotConnected(); }
        public void CheckOutDocumentsFromTeamCenterServer(string ItemID, string RevisionID, bool AllLevels, string FileName, object DownloadLevel) { throw NotConnected(); }
        public void DownladDocumentsFromServerWithOptions(string ItemID, string RevisionID, string FileName, string Options, string RevisionRule, bool AllLevels, bool ReadOnly, int Flags, ref object Result) { throw NotConnected(); }
        public void GetAllRevisions(object Filter, string RevisionRule, ref object RevisionsList) { throw NotConnected(); }

        private static COMException NotConnected() { return new COMException("Teamcenter is not connected."); }
    }
}
