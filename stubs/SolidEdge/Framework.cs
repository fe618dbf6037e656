// Stand-in declarations for the part of Solid Edge's framework type library that 001 lacks
// (Solid Edge is a host program: not rebuilt). Only the members that the suite calls; the SE
// stand-in (stubs/SEStandIn) implements them. Interfaces that raise events carry no ComImport,
// so the tools' WithEvents/Handles bind to plain managed events.
namespace SolidEdgeFramework_VALRETIA
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    public enum SeConnectMode
    {
        seConnectAtStartup = 0,
        seConnectByUser = 1,
        seConnectExternally = 2
    }

    public enum SeDisconnectMode
    {
        seDisconnectAtShutdown = 0,
        seDisconnectByUser = 1,
        seDisconnectExternally = 2
    }

    /// <summary>
    /// Solid Edge's own enumeration also names synchronous part and sheet-metal documents, which
    /// this stub lacks; such a value cast to this enum would show only as its number.
    /// </summary>
    public enum DocumentTypeConstants
    {
        igUnknownDocument = 0,
        igPartDocument = 1,
        igDraftDocument = 2,
        igAssemblyDocument = 3,
        igSheetMetalDocument = 4,
        igWeldmentDocument = 5
    }

    public enum ObjectType
    {
        igApplication = 1,
        igDocument = 2,
        igDimension = 448790528,
        igReference = -768828720,
        igDrawingViewObject = 1231012260,
        igLine2d = 760091584,
        igDVLine2d = 877758166,
        igArc2d = -1654322688,
        igDVArc2d = -1804156302,
        igCircle2d = -1876241792,
        igDVCircle2d = -2074243498,
        igGroup = -637360432,
        igVariable = 1069072816
    }

    public enum ApplicationGlobalConstants
    {
        seApplicationGlobalHighlightColor = 8,
        seApplicationGlobalSelectedColor = 10
    }

    [ComImport, Guid("5D9E5A51-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Application
    {
        string Version { get; }
        string Name { get; }
        object ActiveDocument { get; }
        DocumentTypeConstants ActiveDocumentType { get; }
        string ActiveEnvironment { get; }
        object ActiveWindow { get; }
        object Documents { get; }
        string StatusBar { get; set; }
        int WindowState { get; set; }
        int hWnd { get; }
        bool DisplayAlerts { get; set; }
        bool ScreenUpdating { get; set; }
        bool Interactive { get; set; }
        bool Visible { get; set; }
        object CreateCommand(int CmdFlags);
        void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value);
        void SetGlobalParameter(ApplicationGlobalConstants Parameter, object Value);
        void DoIdle();
    }

    [ComImport, Guid("5D9E5A52-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface CommandBarButton
    {
    }

    [ComImport, Guid("5D9E5A53-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SolidEdgeDocument
    {
        string FullName { get; }
        string Name { get; }
        DocumentTypeConstants Type { get; }
        object Application { get; }
        object Parent { get; }
        bool ReadOnly { get; }
        void Save();
        void SaveAs(string NewName);
        void Close(object SaveChanges);
        HighlightSets HighlightSets { get; }
    }

    [ComImport, Guid("5D9E5A54-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SelectSet : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
        void Add(object Item);
        void RemoveAll();
    }

    [ComImport, Guid("5D9E5A55-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Window
    {
        SelectSet SelectSet { get; }
    }

    [ComImport, Guid("5D9E5A56-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface HighlightSets : IEnumerable
    {
        int Count { get; }
        HighlightSet Add();
        HighlightSet Item(object Index);
    }

    [ComImport, Guid("5D9E5A57-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface HighlightSet
    {
        int Color { get; set; }
        int Count { get; }
        void AddItem(object Item);
        void RemoveAll();
        void Draw();
        void Delete();
    }

    [ComImport, Guid("5D9E5A58-0A4B-11D2-8A38-080036E8B802"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Reference
    {
        object Object { get; }
        object Parent { get; }
        object ImmediateParent { get; }
        ObjectType Type { get; }
    }
}
