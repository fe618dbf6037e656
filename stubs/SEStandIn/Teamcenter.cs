// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and Teamcenter a PDM
// server; neither is rebuilt. What the Teamcenter library (010) asks of a Solid Edge that runs in
// Teamcenter mode:
// - TeamcenterTCE: the PDM object (SolidEdgeTCE) of such an installation. Its settings: the
//   Teamcenter mode (Active), the connected server's version ("" when no server is reachable:
//   offline), the PDM cache folder, and the folder that stands for the server's store
//   (<ServerFolder>\<item id>\<revision>\<dataset files>). It answers from what that store and
//   the cache hold: file lists, revisions, the item/revision of a cached file, downloads and
//   check-outs into the cache.
// - TeamcenterApplication: the application of that installation: the stand-in application whose
//   SolidEdgeTCE is the connected PDM object (the base application's PDM answers "not managed").
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using FW = SolidEdgeFramework_VALRETIA;

    /// <summary>The stand-in application of a Solid Edge in Teamcenter mode: its PDM object is <see cref="Pdm"/>.</summary>
    public class TeamcenterApplication : Application, FW.Application
    {
        public TeamcenterApplication(TeamcenterTCE pdm) { Pdm = pdm; }

        public TeamcenterTCE Pdm { get; }

        public new FW.SolidEdgeTCE SolidEdgeTCE { get { return Pdm; } }
    }

    /// <summary>The PDM (Teamcenter) object of a Solid Edge in Teamcenter mode.</summary>
    public class TeamcenterTCE : FW.SolidEdgeTCE
    {
        private readonly HashSet<string> _checkedOut = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Teamcenter mode on.</summary>
        public bool Active { get; set; }
        /// <summary>Version and release of the connected server; empty when no server is reachable.</summary>
        public string ServerVersion { get; set; } = "";
        public string ServerRelease { get; set; } = "";
        /// <summary>The PDM cache folder.</summary>
        public string CachePath { get; set; } = "";
        /// <summary>The server's store: a folder per item id, in it a folder per revision holding the dataset files.</summary>
        public string ServerFolder { get; set; } = "";

        private bool Connected { get { return Active && !string.IsNullOrEmpty(ServerVersion); } }

        public void GetTeamCenterMode(ref bool bIsActive) { bIsActive = Active; }

        public void GetTeamcenterVersion(ref string VersionText, ref string ReleaseText)
        {
            VersionText = Connected ? ServerVersion : "";
            ReleaseText = Connected ? ServerRelease : "";
        }

        public void GetPDMCachePath(ref string Path) { Path = Active ? CachePath ?? "" : ""; }

        /// <summary>Item id and revision of a file in the cache that is a dataset file of the server; empty otherwise.</summary>
        public void GetDocumentUID(string FileName, ref string ItemID, ref string RevisionID)
        {
            string file = ServerFileOf(FileName);
            ItemID = file == null ? "" : Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(file)));
            RevisionID = file == null ? "" : Path.GetFileName(Path.GetDirectoryName(file));
        }

        /// <summary>The dataset name (the file's base name) of a cached dataset file; empty otherwise.</summary>
        public void GetDatasetNameFromCookie(string FileName, ref string DatasetName)
        {
            string file = ServerFileOf(FileName);
            DatasetName = file == null ? "" : Path.GetFileNameWithoutExtension(file);
        }

        /// <summary>1 when the cached file was checked out in this connection, else 0.</summary>
        public int IsTeamCenterFileCheckedOut(string FileName) { return _checkedOut.Contains(Local(FileName)) ? 1 : 0; }

        /// <summary>The dataset file names of an item revision (none when the server does not hold it).</summary>
        public void GetListOfFilesFromTeamcenterServer(string ItemID, string RevisionID, ref object ListOfFiles, ref int NumberOfFiles)
        {
            string[] names = RevisionFiles(ItemID, RevisionID).Select(Path.GetFileName).ToArray();
            ListOfFiles = names.Cast<object>().ToArray();
            NumberOfFiles = names.Length;
        }

        /// <summary>Downloads a dataset file of the revision into the cache and checks it out. The download
        /// level concerns linked documents, which the store does not hold.</summary>
        public void CheckOutDocumentsFromTeamCenterServer(string ItemID, string RevisionID, bool AllLevels, string FileName, object DownloadLevel)
        {
            _checkedOut.Add(Download(ItemID, RevisionID, FileName));
        }

        /// <summary>Downloads a dataset file of the revision into the cache; Result: the cached file.</summary>
        public void DownladDocumentsFromServerWithOptions(string ItemID, string RevisionID, string FileName, string Options, string RevisionRule, bool AllLevels, bool ReadOnly, int Flags, ref object Result)
        {
            Result = new object[,] { { Download(ItemID, RevisionID, FileName) } };
        }

        /// <summary>
        /// The revisions of the items that match the filter (rows of property name, value; the property
        /// "item_id"), in order: rows of revision id, item id.
        /// </summary>
        public void GetAllRevisions(object Filter, string RevisionRule, ref object RevisionsList)
        {
            Server();
            var filter = (object[,])Filter;
            var rows = new List<string[]>();
            foreach (string item in Directory.GetDirectories(ServerFolder).Select(Path.GetFileName).OrderBy(s => s, StringComparer.Ordinal))
            {
                bool match = true;
                for (int r = filter.GetLowerBound(0); r <= filter.GetUpperBound(0); r++)
                {
                    if ((string)filter[r, 0] != "item_id") throw new COMException("Unknown property: " + filter[r, 0]);
                    match &= item == Convert.ToString(filter[r, 1]);
                }
                if (!match) continue;
                foreach (string rev in Directory.GetDirectories(Path.Combine(ServerFolder, item)).Select(Path.GetFileName).OrderBy(s => s, StringComparer.Ordinal))
                    rows.Add(new[] { rev, item });
            }
            var list = new string[rows.Count, 2];
            for (int i = 0; i < rows.Count; i++) { list[i, 0] = rows[i][0]; list[i, 1] = rows[i][1]; }
            RevisionsList = list;
        }

        private string Download(string itemId, string revId, string fileName)
        {
            string source = RevisionFiles(itemId, revId).FirstOrDefault(f => string.Equals(Path.GetFileName(f), fileName, StringComparison.OrdinalIgnoreCase));
            if (source == null) throw new COMException(string.Format("{0} is not a dataset of {1}/{2}.", fileName, itemId, revId));
            Directory.CreateDirectory(CachePath);
            string target = Path.Combine(CachePath, Path.GetFileName(source));
            File.Copy(source, target, true);
            return Path.GetFullPath(target);
        }

        private IEnumerable<string> RevisionFiles(string itemId, string revId)
        {
            Server();
            if (string.IsNullOrEmpty(itemId) || string.IsNullOrEmpty(revId)) return new string[0];
            string folder = Path.Combine(ServerFolder, itemId, revId);
            return Directory.Exists(folder) ? Directory.GetFiles(folder).OrderBy(s => s, StringComparer.Ordinal) : Enumerable.Empty<string>();
        }

        /// <summary>The server's dataset file of a file that lies in the cache (null when not connected or unknown).</summary>
        private string ServerFileOf(string fileName)
        {
            if (!Connected || string.IsNullOrEmpty(fileName)) return null;
            string local = Local(fileName);
            if (!string.Equals(Path.GetDirectoryName(local), Path.GetFullPath(CachePath).TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)) return null;
            string name = Path.GetFileName(local);
            return Directory.GetDirectories(ServerFolder).SelectMany(Directory.GetDirectories).SelectMany(Directory.GetFiles)
                .OrderBy(s => s, StringComparer.Ordinal)
                .FirstOrDefault(f => string.Equals(Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase));
        }

        private static string Local(string fileName)
        {
            return Path.GetFullPath(fileName.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar));
        }

        private void Server()
        {
            if (!Connected) throw new COMException("Teamcenter is not connected.");
        }
    }
}
