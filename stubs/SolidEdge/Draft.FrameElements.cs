// Stand-in declarations (Solid Edge draft and framework-support type libraries; Solid Edge is not
// rebuilt): what the 005 library (DraftBoundary, SE_2dArea) reads on a sheet to find its frame
// and title block - the sheet setup, the background sheet, line strings, text boxes, balloons and
// block occurrences. The SE stand-in (stubs/SEStandIn/Draft.FrameElements.cs) implements them.
namespace SolidEdgeDraft_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFrameworkSupport_VALRETIA;

    public partial interface Sheet
    {
        SheetSetup SheetSetup { get; }
        bool BackgroundVisible { get; }
        Sheet Background { get; }
        LineStrings2d LineStrings2d { get; }
        TextBoxes TextBoxes { get; }
        Balloons Balloons { get; }
        BlockOccurrences BlockOccurrences { get; }
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011005001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface SheetSetup
    {
        double SheetWidth { get; }
        double SheetHeight { get; }
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011005002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface BlockOccurrences : IEnumerable
    {
        int Count { get; }
        BlockOccurrence Item(object Index);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011005003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface BlockOccurrence
    {
        BlockView BlockView { get; }
        void Range(out double x1, out double y1, out double x2, out double y2);
    }

    [ComImport, Guid("7B3F52D2-2D3C-4F6F-AD12-7C8011005004"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface BlockView
    {
        Lines2d Lines2d { get; }
        LineStrings2d LineStrings2d { get; }
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    using System.Collections;
    using System.Runtime.InteropServices;
    using SolidEdgeFramework_VALRETIA;

    public partial interface Group
    {
        Lines2d Lines2d { get; }
        LineStrings2d LineStrings2d { get; }
    }

    public partial interface DimStyle
    {
        double VerticalBoxGap { get; }
        double TextClearanceGap { get; }
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005001"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface LineStrings2d : IEnumerable
    {
        int Count { get; }
        LineString2d Item(object Index);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005002"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface LineString2d
    {
        /// <summary>The vertices as x1, y1, x2, y2, ... (Count points).</summary>
        void GetVertices(out int NumVertices, ref System.Array Points);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005003"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface TextBoxes : IEnumerable
    {
        int Count { get; }
        TextBox Item(object Index);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005004"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface TextBox
    {
        double Width { get; }
        double Height { get; }
        void GetOrigin(out double x, out double y, out double z);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005005"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Balloons : IEnumerable
    {
        int Count { get; }
        Balloon Item(object Index);
    }

    [ComImport, Guid("6A2E41C1-1C2B-4E5E-9C01-6B7F00005006"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public partial interface Balloon
    {
        int Callout { get; }
        bool Leader { get; }
        double RotationAngle { get; }
        double CalloutTextWidth { get; }
        DimStyle Style { get; }
        void GetKeyPoint(int Index, out double x, out double y, out double z, out KeyPointType KeyPointType, out int HandleType);
    }
}
