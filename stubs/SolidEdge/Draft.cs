// Stand-in declarations for Solid Edge's draft type library (draft documents, sheets, drawing
// views). Solid Edge is not rebuilt: only the members that the suite calls; the SE stand-in
// (stubs/SEStandIn) implements them.
namespace SolidEdgeDraft_VALRETIA
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;
    using SolidEdgeFrameworkSupport_VALRETIA;

    public enum SheetSectionTypeConstants
    {
        igWorkingSection = 0,
        igBackgroundSection = 1,
        igDraftSection = 2,
        igViewportSection = 3
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DraftDocument : SolidEdgeDocument
    {
        Sheet ActiveSheet { get; }
        Sheets Sheets { get; }
        LinearStyles LinearStyles { get; }
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Sheets : IEnumerable
    {
        int Count { get; }
        Sheet Item(object Index);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Sheet
    {
        string Name { get; set; }
        object Parent { get; }
        SheetSectionTypeConstants SectionType { get; }
        Lines2d Lines2d { get; }
        Arcs2d Arcs2d { get; }
        Circles2d Circles2d { get; }
        Dimensions Dimensions { get; }
        DrawingViews DrawingViews { get; }
        void Activate();
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000004"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DrawingViews : IEnumerable
    {
        int Count { get; }
        DrawingView Item(object Index);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000005"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DrawingView
    {
        string Name { get; set; }
        ObjectType Type { get; }
        Sheet Sheet { get; }
        double ScaleFactor { get; }
        void Update();
        void ViewToSheet(double xView, double yView, out double xSheet, out double ySheet);
        void SheetToView(double xSheet, double ySheet, out double xView, out double yView);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011000006"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface DVLine2d
    {
        string Name { get; }
        ObjectType Type { get; }
        DrawingView DrawingView { get; }
        void GetStartPoint(out double x, out double y);
        void GetEndPoint(out double x, out double y);
    }
}
