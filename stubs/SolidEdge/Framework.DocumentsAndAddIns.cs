// Stand-in declarations for the part of Solid Edge's framework type library that Drawing Finder
// (002) and the Teamcenter library (010) call: document status and summary info, the
// application's events, where-used search, the PDM object (SolidEdgeTCE) and the add-in
// interfaces. Solid Edge is a host program and is not rebuilt; the SE stand-in
// (stubs/SEStandIn: Application.Documents.cs, Document.Summary.cs, AddIn.cs) implements these members.
namespace SolidEdgeFramework_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;

    /// <summary>Load/PDM state of a document; 002 indexes its status names with the value (0-6).</summary>
    public enum DocumentStatus
    {
        seDocumentNotLoaded = 0,
        seDocumentLoaded = 1,
        seDocumentLoadedReadOnly = 2,
        seDocumentLoadedCheckedOut = 3,
        seDocumentLoadedCheckedIn = 4,
        seDocumentLoadedReleased = 5,
        seDocumentLoadedObsolete = 6
    }

    public enum SeWindowState
    {
        seWindowStateNormal = 0,
        seWindowStateMinimize = 1,
        seWindowStateMaximize = 2
    }

    /// <summary>How much a PDM download fetches.</summary>
    public enum DocumentDownloadLevel
    {
        seItemInformationOnly = 1,
        seDocumentsOnly = 2,
        seItemAndDocuments = 3
    }

    /// <summary>The open documents (Application.Documents).</summary>
    [ComImport, Guid("5D9E5A5B-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Documents : IEnumerable
    {
        int Count { get; }
        object Application { get; }
        object Item(object Index);
        object Open(string Filename);
    }

    public partial interface SolidEdgeDocument
    {
        DocumentStatus Status { get; }
        object SummaryInfo { get; }
    }

    /// <summary>The summary information of a document file.</summary>
    [ComImport, Guid("5D9E5A59-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SummaryInfo
    {
        string Title { get; set; }
        string Author { get; set; }
        string LastSavedBy { get; }
        string DocumentNumber { get; set; }
        string RevisionNumber { get; set; }
    }

    public partial interface Application
    {
        /// <summary>The application's event source (ISEApplicationEvents_Event).</summary>
        object ApplicationEvents { get; }

        /// <summary>The PDM (Teamcenter) object.</summary>
        SolidEdgeTCE SolidEdgeTCE { get; }

        /// <summary>The documents in the search paths (Nothing: the built-in data management's) that use the model.</summary>
        object FindWhereUsedDocuments(string ModelFile, object SearchPaths, bool IncludeSubFolders, object FileTypes);

        /// <summary>Reads (bGet True) or sets the option "use built-in data management".</summary>
        void Get_Set_UseBiDM_SEOption(bool bGet, ref bool Value);
    }

    /// <summary>Solid Edge's Teamcenter (PDM) interface.</summary>
    [ComImport, Guid("5D9E5A5A-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SolidEdgeTCE
    {
        void GetTeamCenterMode(ref bool bIsActive);
        void GetTeamcenterVersion(ref string VersionText, ref string ReleaseText);
        void GetPDMCachePath(ref string Path);
        void GetDocumentUID(string FileName, ref string ItemID, ref string RevisionID);
        void GetDatasetNameFromCookie(string FileName, ref string DatasetName);
        int IsTeamCenterFileCheckedOut(string FileName);
        void GetListOfFilesFromTeamcenterServer(string ItemID, string RevisionID, ref object ListOfFiles, ref int NumberOfFiles);
        void CheckOutDocumentsFromTeamCenterServer(string ItemID, string RevisionID, bool AllLevels, string FileName, object DownloadLevel);
        void DownladDocumentsFromServerWithOptions(string ItemID, string RevisionID, string FileName, string Options, string RevisionRule, bool AllLevels, bool ReadOnly, int Flags, ref object Result);
        void GetAllRevisions(object Filter, string RevisionRule, ref object RevisionsList);
    }

    /// <summary>The add-in interfaces a tool casts its AddIn object to (no member is called).</summary>
    public partial interface ISEAddIn : AddIn { }
    public partial interface ISEAddInEx : ISEAddIn { }
    public partial interface ISEAddInEx2 : ISEAddInEx { }
}
