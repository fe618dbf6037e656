// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// What every document has besides its elements: its status and summary information, read from
// and written to the first line of the document file (e.g. `part documentnumber=4711
// revision=A lastsavedby=mia status=seDocumentLoadedCheckedOut`), and the files it uses (a draft's
// models, an assembly's components), which FindWhereUsedDocuments searches. Relative file names
// in a document file are relative to the document's folder.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using FW = SolidEdgeFramework_VALRETIA;

    public abstract partial class Document
    {
        private readonly SummaryInfo _summary = new SummaryInfo();
        private FW.DocumentStatus? _status;

        /// <summary>The status the file names, else loaded (read-only when opened so).</summary>
        public FW.DocumentStatus Status
        {
            get { return _status ?? (ReadOnly ? FW.DocumentStatus.seDocumentLoadedReadOnly : FW.DocumentStatus.seDocumentLoaded); }
            set { _status = value; }
        }

        public object SummaryInfo { get { return _summary; } }

        /// <summary>Full paths of the files this document uses (none by default).</summary>
        internal virtual IEnumerable<string> UsedFiles { get { return Enumerable.Empty<string>(); } }

        /// <summary>A file name of the document file as a full path (relative to the document's folder).</summary>
        internal string ResolvePath(string file)
        {
            if (string.IsNullOrEmpty(file)) return file;
            file = file.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar);
            return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(FullName) ?? "", file));
        }

        /// <summary>Reads the first line. Document kinds that read more call this first.</summary>
        internal override void Read(Fields f)
        {
            _summary.Read(f);
            if (f.Has("status")) _status = f.Enum("status", FW.DocumentStatus.seDocumentLoaded);
        }

        internal override void Write(Fields f)
        {
            _summary.Write(f);
            if (_status.HasValue) f.Set("status", _status.Value);
        }
    }

    /// <summary>A document's summary information (title, author, document number, revision, last saved by).</summary>
    public class SummaryInfo : FW.SummaryInfo
    {
        public string Title { get; set; } = "";
        public string Author { get; set; } = "";
        public string LastSavedBy { get; set; } = "";
        public string DocumentNumber { get; set; } = "";
        public string RevisionNumber { get; set; } = "";

        internal void Read(Fields f)
        {
            Title = f.Str("title");
            Author = f.Str("author");
            LastSavedBy = f.Str("lastsavedby");
            DocumentNumber = f.Str("documentnumber");
            RevisionNumber = f.Str("revision");
        }

        internal void Write(Fields f)
        {
            if (Title.Length > 0) f.Set("title", Title);
            if (Author.Length > 0) f.Set("author", Author);
            if (LastSavedBy.Length > 0) f.Set("lastsavedby", LastSavedBy);
            if (DocumentNumber.Length > 0) f.Set("documentnumber", DocumentNumber);
            if (RevisionNumber.Length > 0) f.Set("revision", RevisionNumber);
        }
    }
}
